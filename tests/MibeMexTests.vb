Public Class MibeMexTests
    ' A top ruler over x 0..1000: the step GetAutoStep picks is the one SetRulerDimensions takes,
    ' and GetRulerDimensions reports range and step back.
    <Fact>
    Public Sub TopRulerPicksItsStepAndReportsItsDimensions()
        Using r As New MibeMex.cMibeMex()
            r.Size = New System.Drawing.Size(491, 25)
            r.Orientation = MibeMex.cMibeMex.MibeMexOrientation.HORIZONTAL
            Dim autoStep As Single = r.GetAutoStep(0, 0, 1000, 50)
            ' The step grows from the first increment, 1 for a y span of 50.
            Assert.True(autoStep >= 1)
            Assert.Equal(CSng(Int(autoStep)), autoStep)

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
End Class
