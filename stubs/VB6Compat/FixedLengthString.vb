' Stand-in for the VB6 compatibility library's FixedLengthString, which Mono lacks: a string that
' always holds the given number of characters, padded with spaces or cut.
Public Class FixedLengthString
    Private ReadOnly m_Length As Integer
    Private m_Value As String

    Public Sub New(ByVal MaxChars As Integer)
        m_Length = MaxChars
        m_Value = New String(ChrW(0), MaxChars)
    End Sub

    Public Sub New(ByVal MaxChars As Integer, ByVal InitialValue As String)
        m_Length = MaxChars
        Value = InitialValue
    End Sub

    Public Property Value() As String
        Get
            Return m_Value
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then Value = ""
            m_Value = If(Value.Length >= m_Length, Value.Substring(0, m_Length), Value.PadRight(m_Length))
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return m_Value
    End Function
End Class
