''' <summary>
''' Plays Form1 end to end through GameForm: each test opens a fresh form, clicks menu items,
''' presses keys and fires timer ticks, then checks the menus, picture boxes, timers and Form1's
''' private fields. The form starts the row moving when Start is clicked, moves it one column per
''' Timer1 tick, and places it on Enter or D5. It keeps the score, lives and round across these
''' steps. Tests that check the high-score table write or delete the file at GameForm.HsPath before
''' building the form, so the game finds a known table.
''' </summary>
Public Class GameTests

    <Fact>
    Public Sub LaunchOpensOnANewGame()
        Using f As New GameForm
            Assert.Same(f.MainMenu1, f.Menu)
            Assert.Equal("Start", f.menuStart.Text)
            Assert.True(f.menuStart.Enabled)
            Assert.Equal({"New Game", "High Scores", "-", "About", "Exit"}, f.MenuItem1.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text))
            Assert.False({f.picPaused, f.picPerfect, f.picDone, f.picOver, f.picFinish, f.picHS, f.picHighScore}.Any(Function(p) p.Visible))
            ' Field returns boxed values, so the expected values are an Object array: score 0,
            ' round 1 and five lives.
            Assert.Equal(New Object() {0, 1, 5}, {f.Field("score"), f.Field("CurRound"), f.Field("life")})
            ' The board's and the score board's borders are drawn on the background.
            Dim board As Bitmap = f.Field("bmp_off")
            Dim ox As Integer = f.Field("offsetx"), oy As Integer = f.Field("offsety")
            Dim scoreX As Integer = CType(f.Field("ScoreLoc"), Point).X
            ' One pixel left of the board and the score board's left edge both carry the border
            ' colour, while a pixel inside the board does not.
            Assert.Equal(Color.PaleGoldenrod.ToArgb(), board.GetPixel(ox - 1, oy + 20).ToArgb())
            Assert.Equal(Color.PaleGoldenrod.ToArgb(), board.GetPixel(scoreX, oy + 20).ToArgb())
            Assert.NotEqual(Color.PaleGoldenrod.ToArgb(), board.GetPixel(ox + 20, oy + 20).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub StartPauseAndContinue()
        Using f As New GameForm
            f.menuStart.PerformClick()
            Assert.Equal("Pause", f.menuStart.Text)
            Assert.True(f.Timer1.Enabled)
            ' The first tick after Start puts the row's left end at column 0, as in
            ' RowBouncesAtTheWalls, and the second tick moves it to 1.
            f.Tick(2)
            Assert.Equal(1, f.Field("curX"))

            f.menuStart.PerformClick()
            Assert.Equal("Continue", f.menuStart.Text)
            Assert.True(f.picPaused.Visible)
            Assert.False(f.Timer1.Enabled)
            ' Enter while paused must not place the row: placing raises curY by one, so curY
            ' staying 0 shows nothing was placed.
            f.Press(Keys.Enter)
            Assert.Equal(0, f.Field("curY"))

            f.menuStart.PerformClick()
            Assert.Equal("Pause", f.menuStart.Text)
            Assert.False(f.picPaused.Visible)
            Assert.True(f.Timer1.Enabled)
            ' The column is kept across the pause: one tick moves it from 1 to 2.
            f.Tick()
            Assert.Equal(2, f.Field("curX"))
        End Using
    End Sub

    <Fact>
    Public Sub RowBouncesAtTheWalls()
        Using f As New GameForm
            f.menuStart.PerformClick()
            Dim seen As New List(Of Integer)
            For i As Integer = 1 To 17
                f.Tick()
                ' The tick sequence climbs to 7, then turns back by one per tick, reaches 0 and
                ' climbs again.
                seen.Add(f.Field("curX"))
            Next
            ' A row of 4 has its left end in columns 0 to 7, so its cells stay in the 11 columns.
            Assert.Equal({0, 1, 2, 3, 4, 5, 6, 7, 6, 5, 4, 3, 2, 1, 0, 1, 2}, seen)
            ' The bounce's sound is played on Timer2's tick, through the sound device.
            Assert.True(f.Timer2.Enabled)
            ' OnTick is protected, so it is raised through reflection, and the tick turns Timer2
            ' off.
            GameForm.Raise(f.Timer2, "OnTick", EventArgs.Empty)
            Assert.False(f.Timer2.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub PlacingRows()
        Using f As New GameForm
            f.menuStart.PerformClick()
            ' Before the first tick nothing is placed, so curY stays 0.
            f.Press(Keys.Enter)
            Assert.Equal(0, f.Field("curY"))

            f.Tick()
            ' D5 places the row just as Enter does, covering columns 0 to 3, and scores 200 for
            ' it. yCount holds one count of stacked cells per column.
            f.Press(Keys.D5)
            Assert.Equal(200, f.Field("score"))
            Assert.Equal({1, 1, 1, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0}, f.Field("yCount"))

            f.Tick()
            ' After one tick the second row stands over the same columns 0 to 3, so it keeps all
            ' four cells.
            f.Press(Keys.Enter)
            Assert.Equal(400, f.Field("score"))
            Assert.Equal(4, f.Field("CurBlockLength"))

            ' Columns 2 to 5: the cells over columns 4 and 5 fall to the bottom.
            f.Tick(3)
            f.Press(Keys.Enter)
            ' Three ticks put the row at columns 2 to 5. Only columns 2 and 3 are supported, so
            ' the score grows by 50, not 200, and the row shrinks to 2. curY 3 counts the three
            ' placed rows.
            Assert.Equal(450, f.Field("score"))
            Assert.Equal(2, f.Field("CurBlockLength"))
            Assert.Equal({2, 2, 3, 3, 1, 1, 0, 0, 0, 0, 0, 0, 0}, f.Field("yCount"))
            Assert.Equal(3, f.Field("curY"))
        End Using
    End Sub

    <Fact>
    Public Sub LosingFocusPausesOnlyARunningGame()
        Using f As New GameForm
            ' Before Start there is no running game, so losing focus changes neither the menu text
            ' nor the pause picture.
            f.LoseFocus()
            Assert.Equal("Start", f.menuStart.Text)
            Assert.False(f.picPaused.Visible)

            f.menuStart.PerformClick()
            f.LoseFocus()
            Assert.Equal("Continue", f.menuStart.Text)
            Assert.True(f.picPaused.Visible)
            Assert.False(f.Timer1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub LosingLivesEndsTheGame()
        ' Ten entries of 9000 keep a score of 1200 out of the table, so no name prompt appears.
        GameForm.WriteTable(9000, 9000, 9000, 9000, 9000, 9000, 9000, 9000, 9000, 9000)
        Using f As New GameForm
            f.LoseLife()
            ' One life is lost (5 to 4), and the menu falls back to Start for a replay.
            Assert.Equal(4, f.Field("life"))
            Assert.Equal("Start", f.menuStart.Text)

            ' Start replays the round from the bottom row with a whole row.
            f.menuStart.PerformClick()
            Assert.Equal(0, f.Field("curY"))
            Assert.Equal(4, f.Field("CurBlockLength"))
            ' New Integer(12) {} is thirteen zeros: each column's count is cleared.
            Assert.Equal(New Integer(12) {}, f.Field("yCount"))

            ' This repeats LoseLife's steps by hand, since Start was already clicked. That loss
            ' and four more take life from 4 to -1: six losses in all. The score, 1200, is six
            ' rows of 200, kept across lives.
            f.Tick()
            f.Press(Keys.Enter)
            f.Tick(5)
            f.Press(Keys.Enter)
            For i As Integer = 1 To 4
                f.LoseLife()
            Next
            Assert.Equal(-1, f.Field("life"))
            Assert.True(f.picOver.Visible)
            Assert.False(f.menuStart.Enabled)
            Assert.Equal(1200, f.Field("score"))
        End Using
    End Sub

    <Fact>
    Public Sub CompletingRoundsUpToTheFinish()
        ' With no table file, the finished score beats the empty table and brings up the name
        ' prompt.
        File.Delete(GameForm.HsPath)
        Using f As New GameForm
            For round As Integer = 1 To 7
                f.menuStart.PerformClick()
                Assert.Equal(round, f.Field("CurRound"))
                For row As Integer = 0 To 14
                    ' The row shortens in the second half of rounds 2, 4 and 6, and speeds up as it climbs.
                    Dim length As Integer = {4, 4, 3, 3, 2, 2, 1}(round - 1) - If(round Mod 2 = 0 AndAlso row >= 8, 1, 0)
                    If round = 1 AndAlso row >= 2 Then length = 3
                    Assert.Equal(length, f.Field("CurBlockLength"))
                    ' Row 0 runs at 100 ms, then 88 - 4 × row, floored at 40. Row 5 gives 68, and
                    ' row 12 and above give 40.
                    Assert.Equal(If(row = 0, 100, Math.Max(40, 88 - 4 * row)), f.Timer1.Interval)
                    ' In round 1 the rows from the second on stand one cell to the right: one cell falls.
                    f.Tick(If(round = 1 AndAlso row >= 1, 2, 1))
                    f.Press(Keys.Enter)
                Next
                If round = 1 Then
                    Assert.True(f.picDone.Visible)
                    ' Round 1 totals 7850: 200 for the first row, 50 for the row that loses a
                    ' cell, 200 for each of the other thirteen rows, and a 5000 bonus.
                    Assert.Equal(200 + 50 + 13 * 200 + 5000, f.Field("score"))
                ElseIf round < 7 Then
                    Assert.True(f.picPerfect.Visible)
                    ' Each later round adds 13000, so round 3 ends at 7850 + 26000 = 33850.
                    Assert.Equal(7850 + (round - 1) * 13000, f.Field("score"))
                End If
            Next
            Assert.True(f.picFinish.Visible)
            Assert.Equal(7850 + 6 * 13000, f.Field("score"))
            Assert.False(f.menuStart.Enabled)
            ' The finished game's score beats the empty table: the name prompt.
            Assert.Same(f.MainMenu2, f.Menu)
            Assert.True(f.txtHS.Visible)
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub NewHighScoreIsEntered(ByVal byEnter As Boolean)
        ' A score of 1200 lands between 2000 and 1000 as the fifth entry, and 500 drops off the
        ' end. Its level is written as 1.
        GameForm.WriteTable(5000, 4000, 3000, 2000, 1000, 900, 800, 700, 600, 500)
        Using f As New GameForm
            f.LoseGame()
            Assert.Same(f.MainMenu2, f.Menu)
            Assert.True(f.picHS.Visible)
            f.txtHS.Text = "Ann"
            If byEnter Then
                ' TextBox.OnKeyDown is protected, so Enter is raised through reflection.
                GameForm.Raise(f.txtHS, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Else
                f.mnuDone.PerformClick()
            End If
            Assert.Equal({"n0,5000,2", "n1,4000,2", "n2,3000,2", "n3,2000,2", "Ann,1200,1", "n4,1000,2", "n5,900,2", "n6,800,2", "n7,700,2", "n8,600,2"}, File.ReadAllLines(GameForm.HsPath))
            Assert.False(f.picHS.Visible)
            Assert.True(f.picHighScore.Visible)
            Assert.Same(f.MainMenu3, f.Menu)
        End Using
    End Sub

    <Theory>
    <InlineData(1200, False)>
    <InlineData(1199, True)>
    Public Sub ScoreMustBeatTheLastEntry(ByVal last As Integer, ByVal entered As Boolean)
        ' A score of 1200 must be strictly greater than the last entry. A tie leaves the table
        ' alone, while 1199 is replaced in tenth place and the table stays ten lines long.
        GameForm.WriteTable(5000, 5000, 5000, 5000, 5000, 5000, 5000, 5000, 5000, last)
        Using f As New GameForm
            f.LoseGame()
            Assert.Equal(entered, f.picHS.Visible)
            If entered Then
                f.mnuDone.PerformClick()
                Assert.Equal(",1200,1", File.ReadAllLines(GameForm.HsPath)(9))
                Assert.Equal(10, File.ReadAllLines(GameForm.HsPath).Length)
            End If
        End Using
    End Sub

    <Fact>
    Public Sub HighScoresFromTheMenu()
        File.Delete(GameForm.HsPath)
        Using f As New GameForm
            ' Opening the form with no file creates one with ten entries ",0,0".
            Assert.Equal(Enumerable.Repeat(",0,0", 10), File.ReadAllLines(GameForm.HsPath))
            GameForm.WriteTable(5000, 4000, 3000, 2000, 1000, 900, 800, 700, 600, 500)
            ' The table is written after the form opened, and the first entry's values come back,
            ' so High Scores reads the file when it is clicked.
            f.menuHighScores.PerformClick()
            Assert.True(f.picHighScore.Visible)
            Assert.Same(f.MainMenu3, f.Menu)
            Dim table As HScore() = f.Field("HSarray")
            Assert.Equal({"n0", "5000", "2"}, {table(0).Name, table(0).Score, table(0).Level})

            f.mnuOk.PerformClick()
            Assert.Same(f.MainMenu1, f.Menu)
            Assert.False(f.picHighScore.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub NewGameAfterTheGameIsOver()
        GameForm.WriteTable(9000, 9000, 9000, 9000, 9000, 9000, 9000, 9000, 9000, 9000)
        Using f As New GameForm
            f.LoseGame()
            f.menuNew.PerformClick()
            ' New Game after game over restores five lives, a score of 0 and round 1, and enables
            ' Start again.
            Assert.Equal(New Object() {5, 0, 1}, {f.Field("life"), f.Field("score"), f.Field("CurRound")})
            Assert.True(f.menuStart.Enabled)
            Assert.Equal("Start", f.menuStart.Text)
            Assert.False(f.picOver.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub TallWindowUsesLargeBlocksForEveryRow()
        ' A 400-pixel client height gives a placed row blocks 28 pixels wide.
        Using f As New GameForm(400)
            f.menuStart.PerformClick()
            f.Tick()
            f.Press(Keys.Enter)
            Assert.Equal(28, CType(f.Field("block"), Bitmap).Width)
        End Using
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindow()
        ' There is no Using here: Exit itself closes the window, which the test checks by its
        ' visibility.
        Dim f As New GameForm
        f.menuQuit.PerformClick()
        Assert.False(f.Visible)
    End Sub
End Class
