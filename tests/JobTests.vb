''' <summary>
''' One test a job, through Main's handlers as the program joins them.
''' </summary>
Public Class JobTests

    <Fact>
    Public Sub Start_OpensTheWindowWithAGameRunning()
        Using main As Tetrix.Main = Start()
            Assert.True(main.Visible)
            Assert.Equal("Playing", Status(main))
            Assert.Equal(4, Cells(main).Count)
            Assert.Equal(4, Cells(main, "PreviewSquares").Count)
        End Using
    End Sub

    <Fact>
    Public Sub Falling_EachTickMovesDownAndASettledPieceBringsThePreviewedOne()
        Using main As Tetrix.Main = Start()
            Dim before As List(Of Point) = Cells(main)
            Tick(main)
            Assert.Equal(Moved(before, 0, 1), Cells(main))
            Dim coming As Byte = Member(main, "NextObjectType")
            Dim preview As List(Of Point) = Cells(main, "PreviewSquares")
            Drop(main)
            Assert.Equal(4, Cells(main, "StillSquares").Count)
            Assert.Equal(coming, Member(main, "ObjectType"))
            ' The piece that follows is the previewed type, placed at the preview's cells shifted
            ' three columns right: a preview cell (1, 0) falls in at (4, 0).
            Assert.Equal(Moved(preview, 3, 0), Cells(main))
        End Using
    End Sub

    <Fact>
    Public Sub Moving_LeftAndRightMoveOneColumnUntilBlocked()
        Using main As Tetrix.Main = Start()
            Dim before As List(Of Point) = Cells(main)
            KeyDown(main, Keys.Left)
            Assert.Equal(Moved(before, -1, 0), Cells(main))
            ' Right goes through the menu button's PreviewKeyDown handler, as when the button has
            ' focus, and must undo the Left.
            Run(main, "btnMenu_PreviewKeyDown", Member(main, "btnMenu"), New PreviewKeyDownEventArgs(Keys.Right))
            Assert.Equal(before, Cells(main))
            For i As Integer = 1 To 10
                KeyDown(main, Keys.Left)
            Next
            ' Ten Lefts are more than the field is wide, so the piece ends pressed against column
            ' 0.
            Assert.Equal(0, Cells(main).Min(Function(p) p.X))
            Dim right As Point = Cells(main).OrderBy(Function(p) p.X).Last
            ' A settled square just right of one rightmost cell, so the next Right is blocked by a
            ' square rather than the wall.
            Settle(main, right + New Size(1, 0))
            before = Cells(main)
            KeyDown(main, Keys.Right)
            Assert.Equal(before, Cells(main))
        End Using
    End Sub

    <Fact>
    Public Sub Turning_UpTurnsThePieceUnlessBlocked()
        Using main As Tetrix.Main = Start()
            Tick(main)
            SetMember(main, "ObjectType", 2) ' T
            Dim pos As New Size(3, 1) ' a new piece comes centred at the top, and one tick moves it a row down
            KeyDown(main, Keys.Up)
            Assert.Equal({New Point(2, 0), New Point(1, 1), New Point(2, 1), New Point(2, 2)}.Select(Function(p) p + pos), Cells(main))
            For i As Integer = 1 To 3
                ' Three more turns complete the four phases and bring back the starting shape.
                KeyDown(main, Keys.Up)
            Next
            Dim phase0 As List(Of Point) = Cells(main)
            Assert.Equal({New Point(0, 0), New Point(1, 0), New Point(2, 0), New Point(1, 1)}.Select(Function(p) p + pos), phase0)
            ' (2, 2) + (3, 1) = (5, 3) is a cell of the first turned shape, so the next turn
            ' collides, the cells stay and ObjectPhase stays 0.
            Settle(main, New Point(2, 2) + pos)
            KeyDown(main, Keys.Up)
            Assert.Equal(phase0, Cells(main))
            Assert.Equal(CByte(0), Member(main, "ObjectPhase"))
        End Using
    End Sub

    <Fact>
    Public Sub FastDrop_DownSpeedsUpAndReleaseRestoresTheLevelInterval()
        Using main As Tetrix.Main = Start()
            Dim timer As Timer = Member(main, "Timer")
            Dim before As List(Of Point) = Cells(main)
            KeyDown(main, Keys.Down)
            ' Pressing Down switches to the fast interval and also moves the piece one row at
            ' once.
            Assert.Equal(40, timer.Interval)
            Assert.Equal(Moved(before, 0, 1), Cells(main))
            KeyUp(main, Keys.Down)
            ' Release restores the level interval: 550 with no finished lines, 545 after one, as
            ' FullRows shows.
            Assert.Equal(550, timer.Interval)
        End Using
    End Sub

    <Fact>
    Public Sub FullRows_AFullRowGoesAndTheRowsAboveComeDown()
        Using main As Tetrix.Main = Start()
            Settle(main, Row(19))
            Settle(main, New Point(0, 18))
            ' Row 19 is full before the piece lands, and the check after it settles removes it,
            ' bringing (0, 18) down to (0, 19).
            Drop(main)
            Assert.Contains(New Point(0, 19), Cells(main, "StillSquares"))
            Assert.Equal(5, Cells(main, "StillSquares").Count)
            Assert.Equal(1S, Member(main, "FinishedLines"))
            Assert.Equal(545, Member(main, "Interval"))
            Assert.Equal(545, CType(Member(main, "Timer"), Timer).Interval)
        End Using
    End Sub

    <Fact>
    Public Sub GameOver_ASettledSquareInRowZeroEndsTheGame()
        Using main As Tetrix.Main = Start()
            ' Ten entries of 9 lines keep a zero-line result out of the table, so no name dialog
            ' opens and no Reply is needed here.
            SaveBestScores(9, 9, 9, 9, 9, 9, 9, 9, 9, 9)
            Settle(main, New Point(0, 0))
            ' With a square in row 0, the game ends once the falling piece settles.
            Drop(main)
            Assert.Equal("GameOver", Status(main))
            Assert.False(CType(Member(main, "Timer"), Timer).Enabled)
            ' Paints once in the GameOver state, which must not throw.
            main.Refresh()
        End Using
    End Sub

    <Fact>
    Public Sub BestScores_AResultThatMakesTheTableIsNamedSortedInSavedAndShown()
        ' Five lines beat the 4 and lower, so after sorting the table reads 10 9 8 7 6 5 4 3 2 1
        ' and one of the two 1s drops out.
        SaveBestScores(10, 9, 8, 7, 6, 4, 3, 2, 1, 1)
        Dim shown As Integer = 0
        Using main As Tetrix.Main = Start()
            SetMember(main, "FinishedLines", 5)
            Settle(main, New Point(0, 0))
            Reply(Sub(f)
                      ' An empty name must be stored as the user name, as table(5) checks.
                      f.Controls.OfType(Of TextBox).Single.Text = ""
                      f.DialogResult = DialogResult.OK
                  End Sub,
                  Sub(f)
                      shown = Member(f, "lsvTable").Items.Count
                      f.DialogResult = DialogResult.OK
                  End Sub)
            ' Both dialogs open inside Drop, when the piece settles and ends the game.
            Drop(main)
        End Using
        Dim table As List(Of Tetrix.Main.TabEntry) = BestScores.Load
        Assert.Equal({10, 9, 8, 7, 6, 5, 4, 3, 2, 1}, table.Select(Function(t) CInt(t.Lines)))
        Assert.Equal(Environment.UserName, table(5).Name)
        Assert.Equal(10, shown)
        ' The cacls stand-in runs through Shell, which does not wait for it.
        Dim mode As String = ""
        ' Polled every 100 ms, up to 50 times, until stat's octal mode is 666, read and write for
        ' owner, group and others.
        For i As Integer = 1 To 50
            Dim stat As Process = Process.Start(New ProcessStartInfo("stat", "-c %a """ & BestScores.FullPath & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            mode = stat.StandardOutput.ReadToEnd.Trim
            If mode = "666" Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("666", mode)
    End Sub

    <Fact>
    Public Sub BestScoreMenu_ShowsRankLinesNameAndDate()
        SaveBestScores(12, 3)
        Dim rows As New List(Of String)
        Using main As Tetrix.Main = Start()
            Reply(Sub(f)
                      For Each item As ListViewItem In Member(f, "lsvTable").Items
                          rows.Add(String.Join("|", item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text)))
                      Next
                      f.DialogResult = DialogResult.OK
                  End Sub)
            Member(main, "mnuBestScore").PerformClick()
        End Using
        ' The date text follows the current culture, so the expected value is formatted here with
        ' ToShortDateString too.
        Dim day As String = New Date(2009, 7, 18).ToShortDateString
        Assert.Equal({"1|12|hráč 12|" & day, "2|3|hráč 3|" & day}, rows)
    End Sub

    <Fact>
    Public Sub Pause_MenuAndPKeyToggleAndLostFocusPauses()
        Using main As Tetrix.Main = Start()
            Member(main, "mnuPause").PerformClick()
            Assert.Equal("Paused", Status(main))
            Assert.False(CType(Member(main, "Timer"), Timer).Enabled)
            ' P acts on KeyUp, not KeyDown, and resumes a paused game.
            KeyUp(main, Keys.P)
            Assert.Equal("Playing", Status(main))
            ' Losing focus pauses a running game.
            Run(main, "Main_LostFocus", main, EventArgs.Empty)
            Assert.Equal("Paused", Status(main))
        End Using
    End Sub

    <Fact>
    Public Sub NewGame_MenuAndNKeyStartANewGame()
        Using main As Tetrix.Main = Start()
            Settle(main, New Point(0, 19))
            SetMember(main, "FinishedLines", 3)
            Member(main, "mnuNewGame").PerformClick()
            ' A new game clears the settled squares and the line count.
            Assert.Empty(Cells(main, "StillSquares"))
            Assert.Equal(0S, Member(main, "FinishedLines"))
            Settle(main, New Point(0, 19))
            ' N also acts on KeyUp and starts over.
            KeyUp(main, Keys.N)
            Assert.Empty(Cells(main, "StillSquares"))
            Assert.Equal("Playing", Status(main))
        End Using
    End Sub

    <Fact>
    Public Sub SavedGame_ClosingSavesAndTheNextStartOffersItOnce()
        Dim file As String = Path.Combine(Dir, "Tetrix", "savedGame.bin")
        Dim main As Tetrix.Main = Start()
        Settle(main, New Point(4, 19))
        SetMember(main, "FinishedLines", 7)
        Dim falling As List(Of Point) = Cells(main)
        ' Closing the window writes the game to file.
        main.Close()
        Assert.True(IO.File.Exists(file))
        ' Yes answers the offer box: the saved squares, falling piece and lines come back, and the
        ' file is removed.
        main = Start(DialogResult.Yes)
        Assert.False(IO.File.Exists(file))
        Assert.Equal({New Point(4, 19)}, Cells(main, "StillSquares"))
        Assert.Equal(falling, Cells(main))
        Assert.Equal(7S, Member(main, "FinishedLines"))
        Assert.Equal("Playing", Status(main))
        main.Close()
        ' No declines the offer, and the file is removed all the same, so it is offered once.
        main = Start(DialogResult.No)
        Assert.False(IO.File.Exists(file))
        Assert.Empty(Cells(main, "StillSquares"))
        main.Dispose()
    End Sub

    <Fact>
    Public Sub About_ShowsTheAboutBox()
        Dim caption As String = Nothing
        Using main As Tetrix.Main = Start()
            Reply(Sub(f)
                      caption = f.Text
                      f.DialogResult = DialogResult.OK
                  End Sub)
            Member(main, "mnuAbout").PerformClick()
        End Using
        Assert.Equal("O hre", caption)
    End Sub

    <Fact>
    Public Sub Exit_ClosesTheWindow()
        Dim main As Tetrix.Main = Start()
        Member(main, "mnuExit").PerformClick()
        ' A window shown without ShowDialog is disposed when it closes, which Exit triggers.
        Assert.True(main.IsDisposed)
    End Sub

    <Fact>
    Public Sub MenuButton_AClickShowsTheContextMenu()
        Using main As Tetrix.Main = Start()
            Member(main, "btnMenu").PerformClick()
            Assert.True(Member(main, "mnuContextMenu").Visible)
            ' Closed so the menu does not stay open into later tests.
            Member(main, "mnuContextMenu").Close()
        End Using
    End Sub

    <Fact>
    Public Sub Glass_CompositionTurnsTheStripToGlassAndAResizeResetsIt()
        Using main As Tetrix.Main = Start()
            Try
                Environment.SetEnvironmentVariable("DWM_COMPOSITION", "1")
                ' With the variable set, painting turns the background black; a resize then sets
                ' it back to SteelBlue.
                main.Refresh()
                Assert.Equal(Color.Black, main.BackColor)
                Run(main, "Main_Resize", main, EventArgs.Empty)
                Assert.Equal(Color.SteelBlue, main.BackColor)
            Finally
                ' Cleared in Finally so later tests, which run one at a time, paint without
                ' composition even after a failure.
                Environment.SetEnvironmentVariable("DWM_COMPOSITION", Nothing)
            End Try
            main.Refresh()
            Assert.Equal(Color.SteelBlue, main.BackColor)
        End Using
    End Sub
End Class
