''' <summary>
''' The rules that the jobs rest on.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub FullRows_RowsAboveComeDownByTheFullRowsBeneathThem()
        Using main As Tetrix.Main = Start()
            Settle(main, Row(17))
            Settle(main, Row(19))
            Settle(main, New Point(1, 18), New Point(2, 16))
            ' Called directly, without a piece: (1, 18) has only the full row 19 beneath it and
            ' falls one row to (1, 19), while (2, 16) has rows 17 and 19 beneath and falls two, to
            ' (2, 18).
            Run(main, "CheckLines")
            Assert.Equal({New Point(1, 19), New Point(2, 18)}, Cells(main, "StillSquares"))
            Assert.Equal(2S, Member(main, "FinishedLines"))
        End Using
    End Sub

    <Fact>
    Public Sub BestScores_MostLinesFirstAndAResultEqualToTheTenthStaysOut()
        Dim table As New List(Of Tetrix.Main.TabEntry) From {New Tetrix.Main.TabEntry("a", 3, Now), New Tetrix.Main.TabEntry("b", 9, Now), New Tetrix.Main.TabEntry("c", 5, Now)}
        ' Sorting puts the most lines first: 9, 5, 3.
        table.Sort()
        Assert.Equal({"b", "c", "a"}, table.Select(Function(t) t.Name))

        ' The tenth entry has 4 lines, equal to this game's result, which must not enter.
        SaveBestScores(9, 9, 9, 9, 9, 9, 9, 9, 9, 4)
        Dim asked As Boolean = False
        Using main As Tetrix.Main = Start()
            SetMember(main, "FinishedLines", 4)
            Settle(main, New Point(0, 0))
            ' Disposing the timer at the end of Using keeps it from answering any dialog in later
            ' tests.
            Using Reply(Sub(f)
                            asked = True
                            f.DialogResult = DialogResult.Cancel
                        End Sub)
                Drop(main)
            End Using
            Assert.Equal("GameOver", Status(main))
        End Using
        Assert.False(asked)
        ' The tenth entry is still the saved one with 4 lines.
        Assert.Equal(4S, CType(BestScores.Load, List(Of Tetrix.Main.TabEntry))(9).Lines)
    End Sub

    <Fact>
    Public Sub CheckCollision_EveryEdgeOfTheFieldBlocks()
        Using main As Tetrix.Main = Start()
            For Each outside As Point In {New Point(-1, 5), New Point(10, 5), New Point(5, -1), New Point(5, 20)}
                ' One cell past each edge of the 10 by 20 field collides.
                Assert.True(Run(main, "CheckCollision", New Point() {outside}))
            Next
            ' Opposite corners inside an empty field do not.
            Assert.False(Run(main, "CheckCollision", New Point() {New Point(0, 0), New Point(9, 19)}))
        End Using
    End Sub

    <Fact>
    Public Sub Configuration_ErrorFlagsDecideWhichFailuresShowABox()
        Dim missing As New Tetrix.Configuration("Tetrix", "missing.bin", , Tetrix.Configuration.ErrorMessages.Loading)
        missing.SetBaseDir(Dir)
        Dim shown As String = Nothing
        Reply(Sub(f)
                  shown = f.Text
                  f.DialogResult = DialogResult.OK
              End Sub)
        ' With the Loading flag, a failed load returns Nothing and shows an error box.
        Assert.Null(missing.Load)
        Assert.Equal("Chyba", shown)

        missing.ShowException = Tetrix.Configuration.ErrorMessages.None
        shown = Nothing
        Using Reply(Sub(f) shown = f.Text)
            Assert.Null(missing.Load)
            ' Lets a pending tick run, so a box, if any, would have been seen.
            Application.DoEvents()
        End Using
        Assert.Null(shown)
        Assert.True(missing.Delete)

        ' Any user may rewrite the shared file; Load reads back only the types the program saves.
        missing.Save(New Dictionary(Of String, Integer))
        Assert.Null(missing.Load)
    End Sub
End Class
