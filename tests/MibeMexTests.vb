Public Class MibeMexTests
    ' A top ruler over x 0..1000: the step GetAutoStep picks is the one SetRulerDimensions takes,
    ' and GetRulerDimensions reports range and step back.
    <Fact>
    Public Sub TopRulerPicksItsStepAndReportsItsDimensions()
        Using r As New MibeMex.cMibeMex()
            r.Size = New System.Drawing.Size(491, 25)
            r.Orientation = MibeMex.cMibeMex.MibeMexOrientation.HORIZONTAL
            Dim autoStep As Single = r.GetAutoStep(0, 0, 1000, 50)
            ' The step grows in whole multiples of the first increment, Int(1000 / 200) + 1 = 6 for an
            ' x span of 1000.
            Assert.True(autoStep >= 6)
            Assert.Equal(0.0!, autoStep Mod 6)

            r.SetRulerDimensions(0, 0, 1000, 50)
            Dim xmin, ymin, xmax, ymax, xyStep As Single
            r.GetRulerDimensions(xmin, ymin, xmax, ymax, xyStep)
            Assert.Equal(New Single() {0, 0, 1000, 50, autoStep}, New Single() {xmin, ymin, xmax, ymax, xyStep})

            ' An equal span keeps the step; a step given is taken as given.
            Assert.Equal(autoStep, r.GetAutoStep(500, 0, 1500, 50))
            r.SetRulerDimensions(0, 0, 1000, 50, 25)
            r.GetRulerDimensions(xmin, ymin, xmax, ymax, xyStep)
            Assert.Equal(25.0!, xyStep)
        End Using
    End Sub

    ' A left ruler over y 0..1000 steps along Y, in whole multiples of Int(1000 / 200) + 1 = 6.
    <Fact>
    Public Sub LeftRulerStepsAlongY()
        Using r As New MibeMex.cMibeMex()
            r.Size = New System.Drawing.Size(25, 491)
            r.Orientation = MibeMex.cMibeMex.MibeMexOrientation.VERTICAL
            Assert.Equal(MibeMex.cMibeMex.MibeMexOrientation.Orientation_Y_Left, r.Orientation)
            r.SetRulerDimensions(0, 0, 50, 1000)
            Dim xmin, ymin, xmax, ymax, xyStep As Single
            r.GetRulerDimensions(xmin, ymin, xmax, ymax, xyStep)
            Assert.Equal(New Single() {0, 0, 50, 1000}, New Single() {xmin, ymin, xmax, ymax})
            Assert.True(xyStep >= 6)
            Assert.Equal(0.0!, xyStep Mod 6)
        End Using
    End Sub

    ' A new ruler has no orientation until a later resize picks one, so GetAutoStep has no axis
    ' to step along and gives 0.
    <Fact>
    Public Sub RulerWithoutOrientationGivesNoAutoStep()
        Using r As New MibeMex.cMibeMex()
            r.Size = New System.Drawing.Size(491, 25)
            Assert.Equal(MibeMex.cMibeMex.MibeMexOrientation.Orientation_None, r.Orientation)
            Dim t As Threading.Tasks.Task(Of Single) = Threading.Tasks.Task.Run(Function() r.GetAutoStep(0, 0, 1000, 50))
            Assert.True(t.Wait(5000))
            Assert.Equal(0.0!, t.Result)
        End Using
    End Sub
End Class
