' Keeps an ordered list of Page objects in a VB Collection, reachable by 1-based index or optional
' string key, and lets callers enumerate them with For Each.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
<System.Runtime.InteropServices.ProgId("Pages_NET.Pages")> Public Class Pages
    Implements System.Collections.IEnumerable

    Private m_col_Pages As Collection

    '----------------------------------------

    Private Sub Class_Initialize()
        m_col_Pages = New Collection
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

    Private Sub Class_Terminate()
    End Sub

    Protected Overrides Sub Finalize()
        Class_Terminate()
        MyBase.Finalize()
    End Sub

    '----------------------------------------

    Public ReadOnly Property Count() As Short
        Get
            Count = m_col_Pages.Count
        End Get
    End Property

    '----------------------------------------

    Public Function Item(ByVal x As Object) As Page
        ' Option Strict Off lets the Object from the Collection convert to Page implicitly; x may
        ' be a 1-based index or a key.
        Item = m_col_Pages.Item(x)
    End Function

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = m_col_Pages.GetEnumerator
    End Function

    '----------------------------------------


    Public Sub Add(ByRef x As Page, Optional ByRef in_str_Key As String = Nothing)
        ' Nothing and an empty string compare equal here, so both add the page without a key; a
        ' duplicate key throws ArgumentException.
        If in_str_Key = vbNullString Then
            m_col_Pages.Add(x)
        Else
            m_col_Pages.Add(x, in_str_Key)
        End If

    End Sub


    Public Sub Clear()
        m_col_Pages = New Collection
    End Sub


    Public Sub Remove(ByVal x As Object)
        m_col_Pages.Remove(x)
    End Sub


End Class
