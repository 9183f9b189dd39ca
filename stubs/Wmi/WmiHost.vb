' Stand-in for Windows Management Instrumentation, a Windows host service: GetObject("WinMgmts:")
' answers InstancesOf for the board, processor and BIOS with what this machine tells of them
' (Linux DMI data), or no instance where it tells nothing. Any other GetObject goes to the VB
' run-time. It sits in the global namespace so the parts' existing GetObject calls reach it.
Imports System.IO

Public Module WmiHost
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.ToUpperInvariant().StartsWith("WINMGMTS:") Then Return New WmiService()
        Return Interaction.GetObject(PathName, [Class])
    End Function
End Module

Public Class WmiService
    ' Each class with the property the callers read and the machine's file that tells it.
    Public Function InstancesOf(ByVal ClassName As String) As List(Of WmiObject)
        Dim list As New List(Of WmiObject)
        Dim value As String = Nothing
        Select Case ClassName.ToUpperInvariant()
            Case "WIN32_BASEBOARD" : value = ReadValue("/sys/class/dmi/id/board_serial")
            Case "WIN32_BIOS" : value = ReadValue("/sys/class/dmi/id/product_serial")
            Case "WIN32_PROCESSOR" : value = CpuSerial()
        End Select
        If Not String.IsNullOrEmpty(value) Then list.Add(New WmiObject(value))
        Return list
    End Function

    Private Shared Function ReadValue(ByVal path As String) As String
        Try
            Return File.ReadAllText(path).Trim()
        Catch
            Return Nothing
        End Try
    End Function

    Private Shared Function CpuSerial() As String
        Try
            For Each line As String In File.ReadAllLines("/proc/cpuinfo")
                If line.StartsWith("Serial", StringComparison.OrdinalIgnoreCase) Then Return line.Substring(line.IndexOf(":"c) + 1).Trim()
            Next
        Catch
        End Try
        Return Nothing
    End Function
End Class

Public Class WmiObject
    Private ReadOnly m_Value As String

    Public Sub New(ByVal Value As String)
        m_Value = Value
    End Sub

    Public ReadOnly Property SerialNumber() As String
        Get
            Return m_Value
        End Get
    End Property

    Public ReadOnly Property UniqueID() As String
        Get
            Return m_Value
        End Get
    End Property
End Class
