' Stand-in for the VB6 compatibility library's control arrays (ButtonArray, TextBoxArray, ...), which
' Mono lacks: controls reached by index, whose events the array raises with the control as sender.
Imports System.ComponentModel

Public Class BaseControlArray(Of T As {Control, New})
    Inherits Component
    Implements ISupportInitialize

    Private ReadOnly m_Items As New SortedDictionary(Of Short, T)

    ''' <summary>
    ''' This stub offers only these seven events, shared by every array here, and CheckStateChanged
    ''' fires only for check boxes; the library's own arrays such as ButtonArray raise many more,
    ''' MouseDown and MouseUp among them.
    ''' </summary>
    Public Event Click As EventHandler
    Public Event TextChanged As EventHandler
    Public Event CheckStateChanged As EventHandler
    Public Event KeyPress As KeyPressEventHandler
    Public Event KeyDown As KeyEventHandler
    Public Event KeyUp As KeyEventHandler
    Public Event MouseMove As MouseEventHandler

    Public Sub New()
    End Sub

    Public Sub New(ByVal Container As IContainer)
        Container.Add(Me)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Short) As T
        Get
            Return m_Items(Index)
        End Get
    End Property

    Public Function Count() As Short
        Return CShort(m_Items.Count)
    End Function

    Public Function LBound() As Short
        Return If(m_Items.Count = 0, 0S, m_Items.Keys.First())
    End Function

    Public Function UBound() As Short
        Return If(m_Items.Count = 0, -1S, m_Items.Keys.Last())
    End Function

    Public Function GetIndex(ByVal o As Object) As Short
        For Each kv As KeyValuePair(Of Short, T) In m_Items
            If kv.Value Is o Then Return kv.Key
        Next
        Return -1
    End Function

    Public Sub SetIndex(ByVal o As T, ByVal Index As Short)
        m_Items(Index) = o
        AddHandler o.Click, Sub(s, e) RaiseEvent Click(s, e)
        AddHandler o.TextChanged, Sub(s, e) RaiseEvent TextChanged(s, e)
        AddHandler o.KeyPress, Sub(s, e) RaiseEvent KeyPress(s, e)
        AddHandler o.KeyDown, Sub(s, e) RaiseEvent KeyDown(s, e)
        AddHandler o.KeyUp, Sub(s, e) RaiseEvent KeyUp(s, e)
        AddHandler o.MouseMove, Sub(s, e) RaiseEvent MouseMove(s, e)
        Dim c As CheckBox = TryCast(o, CheckBox)
        If c IsNot Nothing Then AddHandler c.CheckStateChanged, Sub(s, e) RaiseEvent CheckStateChanged(s, e)
    End Sub

    ' A new element like element 0 (VB6's Load), in the same container and hidden.
    Public Sub Load(ByVal Index As Short)
        Dim src As T = m_Items(LBound())
        Dim o As New T
        o.Size = src.Size
        o.Location = src.Location
        o.Font = src.Font
        o.BackColor = src.BackColor
        o.ForeColor = src.ForeColor
        o.Text = src.Text
        o.Visible = False
        If src.Parent IsNot Nothing Then src.Parent.Controls.Add(o)
        SetIndex(o, Index)
    End Sub

    Public Sub Unload(ByVal Index As Short)
        Dim o As T = m_Items(Index)
        m_Items.Remove(Index)
        If o.Parent IsNot Nothing Then o.Parent.Controls.Remove(o)
        o.Dispose()
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub
End Class

Public Class ButtonArray
    Inherits BaseControlArray(Of Button)
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
End Class

Public Class LabelArray
    Inherits BaseControlArray(Of Label)
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
End Class

Public Class TextBoxArray
    Inherits BaseControlArray(Of TextBox)
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
End Class

Public Class CheckBoxArray
    Inherits BaseControlArray(Of CheckBox)
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
End Class

Public Class GroupBoxArray
    Inherits BaseControlArray(Of GroupBox)
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
End Class

Public Class PictureBoxArray
    Inherits BaseControlArray(Of PictureBox)
    Public Sub New(ByVal Container As IContainer)
        MyBase.New(Container)
    End Sub
End Class
