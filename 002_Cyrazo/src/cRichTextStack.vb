Public Class cRichTextStack
    ''' <summary>
    ''' Slot 0 stays empty; entries occupy 1 to level, so UBound always equals level.
    ''' </summary>
    Private stackValue() As Object
    Private level As Integer

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    Public ReadOnly Property stackLevel() As Short
        Get
            stackLevel = UBound(stackValue)
        End Get

    End Property

    Private Sub Class_Initialize_Renamed()
        ReDim stackValue(0)
        level = 0
    End Sub

    ''' <summary>
    ''' Returns Nothing in every case.
    ''' </summary>
    Public Function Clear() As Object  ' Löschen aller Einträge 
        ReDim stackValue(0)
        level = 0
    End Function

    Public Sub push(ByRef elem As Object) '--Eine Info auf den Stack legen (Adresse)
        level = level + 1
        ReDim Preserve stackValue(level)
        stackValue(level) = elem
    End Sub

    Public Function pop() As Object ' --Letzte Info zurueckholen
        'In   (--) ohne
        'Out  <Info> zuletzt auf den Stack gelegte Adresse
        ' (Nothing bei Stack leer)
        Dim var As Object
        If level > 0 Then
            var = stackValue(level)
            level = level - 1
            ' Shrinking keeps UBound equal to level, which stackLevel reports.
            ReDim Preserve stackValue(level)
        Else
            var = Nothing
        End If
        pop = var
    End Function

    Public Function popNo(ByRef WhatLevel As Integer) As Object
        'In   (--) ohne
        'Out  <Info> auf der angegebenen Ebene abgelegte Adresse
        ' (Nothing bei Stack leer)
        Dim var As Object
        ' Reads without removing; position 1 is the oldest entry and level the newest.
        If level > 0 And WhatLevel <= level Then
            var = stackValue(WhatLevel)
        Else
            var = Nothing
        End If
        popNo = var
    End Function

End Class
