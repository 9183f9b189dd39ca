' The engine's clipboard and change commands from the program's start: Cut, Copy and Paste
' Cyrazo, the changes of 3D elevation and height, text and text height, fill, line style, and a
' block made with Block and inserted again.
<Collection("Engine globals")>
Public Class ChangeCommandTests
    ' Draws a line from 0,0 to 20,10 as typed at the command line; its handle.
    Private Shared Function TypedLine(ByVal main As MDIFormMain, ByVal c As Cyrazo.cCyrazo) As Integer
        TypeLine(main, "LINE")
        TypeLine(main, "0,0")
        TypeLine(main, "20,10")
        TypeLine(main, Chr(27))
        Dim it = Items(c)
        Return it(it.Count - 1).Item3
    End Function

    <Fact>
    Public Sub CopiedLineIsPastedIntoASecondDrawingAndCutRemovesIt()
        Dim counts As New List(Of Integer)
        Dim pasted() As Single = Nothing
        RunApp(Sub(main, child)
                   Dim c As Cyrazo.cCyrazo = child.cCyrazo1
                   c.SelectItems({0, TypedLine(main, c)})
                   ClickMenu(main, "COPY_CYRAZO")
                   counts.Add(Items(c).Count)
                   ClickMenu(main, "NEW")
                   Dim second As frmCyrazo = main.ActiveMdiChild
                   ClickMenu(main, "PASTE_CYRAZO")
                   Dim it = Items(second.cCyrazo1)
                   counts.Add(it.Count)
                   If it.Count = 1 Then pasted = it(0).Item2
                   child.Activate() : Pump(300)
                   c.SelectItems({0, Items(c)(0).Item3})
                   ClickMenu(main, "CUT_CYRAZO")
                   counts.Add(Items(c).Count)
               End Sub)
        Assert.Equal({1, 1, 0}, counts.ToArray())
        Assert.Equal({0.0F, 0.0F, 20.0F, 10.0F}, {pasted(1), pasted(2), pasted(4), pasted(5)})
    End Sub
End Class
