' Stand-in for the VB6 compatibility library's Support module (Microsoft.VisualBasic.Compatibility.VB6),
' which Mono lacks: only the members the five parts call, each doing the real work.
Imports System.Runtime.InteropServices

Public Enum FormShowConstants
    Modeless = 0
    Modal = 1
End Enum

<HideModuleName()> Public Module Support
    Private m_TwipsX As Single
    Private m_TwipsY As Single

    ' Twips per screen pixel: 1440 twips make an inch.
    Private Sub ReadDpi()
        If m_TwipsX <> 0 Then Exit Sub
        Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
            m_TwipsX = 1440 / g.DpiX
            m_TwipsY = 1440 / g.DpiY
        End Using
    End Sub

    Public Function TwipsPerPixelX() As Single
        ReadDpi()
        Return m_TwipsX
    End Function

    Public Function TwipsPerPixelY() As Single
        ReadDpi()
        Return m_TwipsY
    End Function

    Public Function PixelsToTwipsX(ByVal X As Double) As Double
        Return X * TwipsPerPixelX()
    End Function

    Public Function PixelsToTwipsY(ByVal Y As Double) As Double
        Return Y * TwipsPerPixelY()
    End Function

    Public Function TwipsToPixelsX(ByVal X As Double) As Double
        Return X / TwipsPerPixelX()
    End Function

    Public Function TwipsToPixelsY(ByVal Y As Double) As Double
        Return Y / TwipsPerPixelY()
    End Function

    Private Function ChangeStyle(ByVal CurrentFont As Font, ByVal Style As FontStyle, ByVal Value As Boolean) As Font
        Dim s As FontStyle = If(Value, CurrentFont.Style Or Style, CurrentFont.Style And Not Style)
        Return New Font(CurrentFont.FontFamily, CurrentFont.Size, s, CurrentFont.Unit, CurrentFont.GdiCharSet)
    End Function

    Public Function FontChangeName(ByVal CurrentFont As Font, ByVal Name As String) As Font
        Return New Font(Name, CurrentFont.Size, CurrentFont.Style, CurrentFont.Unit, CurrentFont.GdiCharSet)
    End Function

    Public Function FontChangeSize(ByVal CurrentFont As Font, ByVal Size As Single) As Font
        Return New Font(CurrentFont.FontFamily, Size, CurrentFont.Style, CurrentFont.Unit, CurrentFont.GdiCharSet)
    End Function

    Public Function FontChangeGdiCharSet(ByVal CurrentFont As Font, ByVal GdiCharSet As Byte) As Font
        Return New Font(CurrentFont.FontFamily, CurrentFont.Size, CurrentFont.Style, CurrentFont.Unit, GdiCharSet)
    End Function

    Public Function FontChangeBold(ByVal CurrentFont As Font, ByVal Bold As Boolean) As Font
        Return ChangeStyle(CurrentFont, FontStyle.Bold, Bold)
    End Function

    Public Function FontChangeItalic(ByVal CurrentFont As Font, ByVal Italic As Boolean) As Font
        Return ChangeStyle(CurrentFont, FontStyle.Italic, Italic)
    End Function

    Public Function FontChangeUnderline(ByVal CurrentFont As Font, ByVal Underline As Boolean) As Font
        Return ChangeStyle(CurrentFont, FontStyle.Underline, Underline)
    End Function

    Public Function FontChangeStrikeout(ByVal CurrentFont As Font, ByVal Strikeout As Boolean) As Font
        Return ChangeStyle(CurrentFont, FontStyle.Strikeout, Strikeout)
    End Function

    ' A copy of the array, so that the caller's changes don't reach the source.
    Public Function CopyArray(ByVal Src As Array) As Array
        If Src Is Nothing Then Return Nothing
        Return CType(Src.Clone(), Array)
    End Function

    Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "", Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday, Optional ByVal WeekOfYear As FirstWeekOfYear = FirstWeekOfYear.Jan1) As String
        If Expression Is Nothing OrElse IsDBNull(Expression) Then Return ""
        If TypeOf Expression Is Date AndAlso Style <> "" Then Return CDate(Expression).ToString(DateStyle(Style))
        Return Strings.Format(Expression, Style)
    End Function

    ' VB6's date letters, in any case, as .NET's: n is the minute, and m the month except right after
    ' an hour, where it is the minute too. "YYYYMMDDHHNNSS" gives "yyyyMMddHHmmss".
    Private Function DateStyle(ByVal Style As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim last As Char
        For Each c As Char In Style
            Dim lc As Char = Char.ToLowerInvariant(c)
            Select Case lc
                Case "y"c, "d"c, "s"c : sb.Append(lc)
                Case "h"c : sb.Append("H"c)
                Case "n"c : sb.Append("m"c)
                Case "m"c : sb.Append(If(last = "h"c, "m"c, "M"c))
                Case Else : sb.Append(c)
            End Select
            If Char.IsLetter(lc) AndAlso lc <> "m"c Then last = lc
        Next
        ' A lone letter would be read as a standard format.
        Return If(sb.Length = 1, "%" & sb.ToString(), sb.ToString())
    End Function

    ' An OLE colour (system colours have the high bit set) as a Color.
    Public Function TranslateColor(ByVal OleColor As Integer) As Color
        Return ColorTranslator.FromOle(OleColor)
    End Function

    Public Function GetItemString(ByVal Control As Object, ByVal Index As Integer) As String
        Dim o As Object = Control.Items.Item(Index)
        Return If(o Is Nothing, "", o.ToString())
    End Function

    Public Sub SetItemString(ByVal Control As Object, ByVal Index As Integer, ByVal Value As String)
        Control.Items.Item(Index) = Value
    End Sub

    Public Function GetHInstance() As IntPtr
        Dim a As Global.System.Reflection.Assembly = If(Global.System.Reflection.Assembly.GetEntryAssembly(), Global.System.Reflection.Assembly.GetCallingAssembly())
        Return Marshal.GetHINSTANCE(a.GetModules()(0))
    End Function

    Public Sub ShowForm(ByVal Form As Form, Optional ByVal Modal As Integer = 0, Optional ByVal OwnerForm As Form = Nothing)
        If Modal = FormShowConstants.Modal Then
            Form.ShowDialog(OwnerForm)
        Else
            If OwnerForm IsNot Nothing Then Form.Owner = OwnerForm
            Form.Show()
        End If
    End Sub

    ' The picture as the object that stands for it: callers read its Handle.
    Public Function ImageToIPictureDisp(ByVal Image As Image) As Object
        Return If(Image Is Nothing, Nothing, New PictureHolder(Image))
    End Function
End Module

Public Class PictureHolder
    Public ReadOnly Image As Image
    Private m_Handle As Integer

    Public Sub New(ByVal Image As Image)
        Me.Image = Image
    End Sub

    Public ReadOnly Property Handle() As Integer
        Get
            If m_Handle = 0 AndAlso TypeOf Image Is Bitmap Then m_Handle = CType(Image, Bitmap).GetHbitmap().ToInt32()
            Return m_Handle
        End Get
    End Property
End Class
