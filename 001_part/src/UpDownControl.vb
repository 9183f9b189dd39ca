' A numeric up-down control whose choices are a list of items, rebuilt from maximum down to
' minimum in whole steps or in tenths whenever a bound or the step mode is set. Each text change
' in UpDown1 goes through pChange, which parses or steps the value, clamps or wraps it to the
' bounds, selects the matching item and raises Change. Value, EraseValue and pChange share
' m_bPauseEvents, so that their own writes to the text don't re-enter pChange. Bounds and step
' mode must be set before Value, because Value does nothing while the list is empty.
Option Strict Off
Option Explicit On

Friend Class UpDownControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Last accepted value; pChange compares new text with it to find the stepping direction, and
    ''' falls back to it when a value is out of range without Repeat.
    ''' </summary>
    Private m_dValue As Single
    Private m_bDecimalStep As Boolean
    Private m_lMinValue As Integer
    Private m_lMaxValue As Integer
    Private m_bPauseEvents As Boolean
    ''' <summary>
    ''' Set by EraseValue, so the next empty text restores the minimum instead of being parsed.
    ''' </summary>
    Private m_bValueErased As Boolean
    Private m_bRepeat As Boolean
    Private m_bManualChange As Boolean

    Public Event Change(ByVal Sender As Object, ByVal e As System.EventArgs)

    Public Sub New()
        InitializeComponent()
        Call UserControl_Initialize()
    End Sub

    Public ReadOnly Property hwnd() As Integer
        Get
            hwnd = Me.Handle.ToInt32
        End Get
    End Property

    Public Property Tag() As String
        Get
            Tag = CStr(MyBase.Tag)
        End Get
        Set(ByVal Value As String)
            MyBase.Tag = Value
        End Set
    End Property

    Public Property Value() As Single
        Get
            Value = m_dValue
        End Get
        Set(ByVal dValue As Single)

            ' The value is not stored either, so a Value set before any bound or step mode is
            ' lost.
            If UpDown1.Items.Count = 0 Then Exit Property

            ' A decimal box's change steps a tenth from the old value, so its item is selected
            ' here with events paused.
            m_bPauseEvents = m_bDecimalStep
            ' Decimal items are Doubles, so the rounded Double matches, e.g. 2.345 finds item 2.3;
            ' no match gives -1 and clears the selection.
            If m_bDecimalStep Then UpDown1.SelectedIndex = UpDown1.Items.IndexOf(Math.Round(CDbl(dValue), 1))
            UpDown1.Text = CStr(dValue)
            m_bPauseEvents = False

            m_dValue = dValue

        End Set
    End Property

    Public Property DecimalStep() As Boolean
        Get
            DecimalStep = m_bDecimalStep
        End Get
        Set(ByVal bDecimalStep As Boolean)

            m_bDecimalStep = bDecimalStep

            Call InitItemsList()

        End Set
    End Property

    Public Property MinValue() As Integer
        Get
            MinValue = m_lMinValue
        End Get
        Set(ByVal lMinValue As Integer)

            m_lMinValue = lMinValue

            Call InitItemsList()

        End Set
    End Property

    Public Property MaxValue() As Integer
        Get
            MaxValue = m_lMaxValue
        End Get
        Set(ByVal lMaxValue As Integer)

            m_lMaxValue = lMaxValue

            Call InitItemsList()

        End Set
    End Property

    Public Property Repeat() As Boolean
        Get
            Repeat = m_bRepeat
        End Get
        Set(ByVal bRepeat As Boolean)
            m_bRepeat = bRepeat
        End Set
    End Property

    Public Property Enabled() As Boolean
        Set(ByVal vValue As Boolean)
            MyBase.Enabled = vValue
        End Set
        Get
            Enabled = MyBase.Enabled
        End Get
    End Property

    Private Sub UserControl_Initialize()
        On Error Resume Next
        ' The minimum stays at the Integer default 0, and the list stays empty until a bound or
        ' DecimalStep is set.
        m_dValue = 1.0#
        m_lMaxValue = 1000
    End Sub

    Public Sub EraseValue()

        m_bPauseEvents = True
        UpDown1.Text = ""
        ' The hidden value becomes the minimum, so later stepping starts from there.
        m_dValue = m_lMinValue
        m_bPauseEvents = False
        m_bValueErased = True

    End Sub

    Private Sub InitItemsList()

        ' Mono keeps the old index through Clear and Add, past the new list's end.
        UpDown1.SelectedIndex = -1
        UpDown1.Items.Clear()

        If m_bDecimalStep = True Then
            ' Counting in tenths as Long avoids overflow on the multiply; e.g. min 1 and max 2
            ' give 2, 1.9, …, 1 (11 items).
            For l As Long = CLng(m_lMaxValue) * 10 To CLng(m_lMinValue) * 10 Step -1
                UpDown1.Items.Add(l / 10)
            Next l
        Else
            ' Whole-step items are Integers, which is why the lookup further down uses CInt.
            For l As Integer = m_lMaxValue To m_lMinValue Step -1
                UpDown1.Items.Add(l)
            Next l
        End If

    End Sub

    Private Sub pChange()

        Dim lTempValue As Double
        Dim iDirection As Short

        On Error GoTo Err_Change

        If UpDown1.Items.Count = 0 Then Exit Sub

        If m_bPauseEvents = True Then Exit Sub

        m_bPauseEvents = True

        ' Blank text after EraseValue writes the minimum back with events paused, and raises no
        ' Change.
        If UpDown1.Text = "" And m_bValueErased = True Then

            UpDown1.Text = CStr(m_lMinValue)

            m_bValueErased = False

        Else

            If m_bManualChange = True Then
                If IsNumeric(UpDown1.Text) = False Then
                    UpDown1.Text = CStr(m_dValue)
                    GoTo Exit_Change
                End If

                lTempValue = Val(Replace(UpDown1.Text, ",", ".", , , CompareMethod.Binary))

                If m_bDecimalStep = False Then
                    lTempValue = Int(lTempValue)
                Else
                    lTempValue = Math.Round(lTempValue, 1)
                End If
            Else
                ' The direction comes from the list's new text against the previous value; equal
                ' values leave it 0, so the value doesn't move.
                If m_dValue > Val(Replace(UpDown1.Text, ",", ".", , , CompareMethod.Binary)) Then
                    iDirection = -1
                ElseIf m_dValue < Val(Replace(UpDown1.Text, ",", ".", , , CompareMethod.Binary)) Then
                    iDirection = 1
                End If

                If m_bDecimalStep = True Then
                    ' Decimal mode steps exactly one tenth from the old value, e.g. 2.3 rising
                    ' gives 2.4.
                    lTempValue = Math.Round(iDirection * 0.1 + m_dValue, 1)
                Else
                    lTempValue = Val(Replace(UpDown1.Text, ",", ".", , , CompareMethod.Binary))
                End If
            End If

            ' With min 0 and max 10, a value of 11 becomes 0 under Repeat; otherwise it keeps the
            ' previous value.
            If m_lMinValue > lTempValue Or m_lMaxValue < lTempValue Then
                If m_bRepeat = True Then
                    If m_lMinValue > lTempValue Then
                        lTempValue = m_lMaxValue
                    Else
                        lTempValue = m_lMinValue
                    End If
                Else
                    lTempValue = m_dValue
                End If
            End If

            ' Selecting the item rewrites the text, which is safe from re-entry only because
            ' events are still paused here.
            UpDown1.SelectedIndex = If(m_bDecimalStep, UpDown1.Items.IndexOf(Math.Round(lTempValue, 1)), UpDown1.Items.IndexOf(CInt(lTempValue)))

            m_dValue = lTempValue

            If fProgramIsTerminating = False Then
                RaiseEvent Change(Me, New System.EventArgs())
            End If

        End If

Exit_Change:
        m_bPauseEvents = False

        Exit Sub
' Any error resumes at Exit_Change, so the pause flag is always cleared and no Change is raised
' for that attempt.
Err_Change:

        Resume Exit_Change

    End Sub


    Private Sub UpDown1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UpDown1.TextChanged

        If m_bPauseEvents = True Then Exit Sub
        Call pChange()

    End Sub

End Class
