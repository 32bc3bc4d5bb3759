''' <summary>
''' Plays Form1 in a real window, as a player would, with the word lists that ship beside the
''' program. Every test lets its round finish before the form is disposed.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Holds one shown Form1 and drives it the way a player would. Private fields are read by name
    ''' through reflection, buttons are pressed with PerformClick, and the message queue is pumped
    ''' so the form's own timers and events run on the test thread.
    ''' </summary>
    Private NotInheritable Class Game
        Implements IDisposable

        Public ReadOnly Form As New Form1()

        Public Sub New()
            ' The form is shown first because PerformClick does nothing on a button that cannot be
            ' selected, and a control on a hidden form cannot be selected.
            Form.Show()
        End Sub

        Public Function Value(name As String) As Object
            ' Looks up a non-public instance field of Form1 by its exact name. If the name is
            ' wrong, GetField returns Nothing and the GetValue call throws instead of returning a
            ' value.
            Return GetType(Form1).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Form)
        End Function

        Public Function Text(name As String) As String
            Return CType(Value(name), Control).Text
        End Function

        Public Sub Start(level As Integer, count As Integer)
            ' Levels are numbered from 1 and list indices from 0, so level 3 selects index 2.
            CType(Value("cboLevel"), ComboBox).SelectedIndex = level - 1
            CType(Value("txtWordCount"), TextBox).Text = count.ToString()
            CType(Value("btnStart"), Button).PerformClick()
        End Sub

        ''' <summary>Pumps until the next word has shown and hidden again, and returns it.</summary>
        Public Function AskedWord() As String
            ' Waiting for the label to become empty after it was filled means the word has been
            ' shown and hidden again; the text captured in between is the asked word.
            PumpUntil(Function() Text("lblWord") <> "")
            Dim shown = Text("lblWord")
            PumpUntil(Function() Text("lblWord") = "")
            Return shown
        End Function

        Public Sub Answer(text As String)
            CType(Value("txtAnswer"), TextBox).Text = text
            CType(Value("btnSubmit"), Button).PerformClick()
        End Sub

        ''' <summary>
        ''' DoEvents processes pending messages, such as timer ticks, while the test waits. The 10
        ''' ms sleep keeps the loop from spinning, and after 10 seconds the wait throws so a stuck
        ''' round fails the test instead of hanging it.
        ''' </summary>
        Public Sub PumpUntil(done As Func(Of Boolean))
            Dim watch = Stopwatch.StartNew()
            Do Until done()
                If watch.ElapsedMilliseconds > 10000 Then Throw New TimeoutException()
                Application.DoEvents()
                Thread.Sleep(10)
            Loop
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Form.Dispose()
        End Sub
    End Class

    <Fact>
    Public Sub ProgramOpensTheGameAtLevelOneWithTenWords()
        Dim title As String = Nothing, levels As String() = Nothing, level As Integer = -1, count As String = Nothing
        ' Program.Main blocks in its message loop, so the check runs from the Idle event. It reads
        ' the open Form1's state once and then closes the form, which lets Main return.
        Dim onIdle As EventHandler =
            Sub(sender, e)
                Dim form = Application.OpenForms.OfType(Of Form1)().FirstOrDefault()
                ' Idle fires again and again; once title is set, later calls return without doing
                ' anything.
                If form Is Nothing OrElse title IsNot Nothing Then Return
                Dim combo = form.Controls.OfType(Of ComboBox)().Single()
                title = form.Text
                levels = combo.Items.Cast(Of String)().ToArray()
                level = combo.SelectedIndex
                ' The first TextBox on the form is taken to be the word-count box.
                count = form.Controls.OfType(Of TextBox)().First().Text
                form.Close()
            End Sub
        AddHandler Application.Idle, onIdle
        Try
            GetType(Form1).Assembly.GetType("Spelling.Program").GetMethod("Main").Invoke(Nothing, Nothing)
        Finally
            ' The handler is removed even if Main throws, so it cannot fire during later tests.
            RemoveHandler Application.Idle, onIdle
        End Try

        Assert.Equal("Spelling Bee", title)
        Assert.Equal({"1 - Beginning", "2 - Intermediate", "3 - Average", "4 - Advanced", "5 - Speed Reader"}, levels)
        Assert.Equal(0, level)
        Assert.Equal("10", count)
    End Sub

    <Theory>
    <InlineData(1, "spell1.dat")>
    <InlineData(2, "spell2.dat")>
    <InlineData(3, "spell3.dat")>
    <InlineData(4, "spell4.dat")>
    <InlineData(5, "spell4.dat")>
    Public Sub StartShowsAWordFromTheLevelsListThenHidesIt(level As Integer, fileName As String)
        Using game As New Game()
            game.Start(level, 1)
            Assert.Equal("Get Ready...", game.Text("lblStatus"))
            Dim shown = game.AskedWord()

            Assert.Equal(game.Value("CurrentWord"), shown)
            ' The word lists are read from the current directory. Level 5 uses the same list as
            ' level 4.
            Assert.Contains(shown, IO.File.ReadAllLines(fileName))
            Assert.True(CType(game.Value("txtAnswer"), Control).Visible)
        End Using
    End Sub

    <Fact>
    Public Sub LevelTwoEndsAWordOnlyOnTheSecondWrongAnswer()
        Using game As New Game()
            game.Start(2, 1)
            Dim word = game.AskedWord()

            game.Answer(word & "x")
            Assert.Equal("Incorrect. Please try again.", game.Text("lblStatus"))
            ' At level 2, the first wrong answer keeps the same word and leaves WrongCount at 0;
            ' only the second wrong answer counts and shows the correct spelling.
            Assert.Equal(0, game.Value("WrongCount"))

            game.Answer(word & "x")
            Assert.Equal("Incorrect. Correct spelling: " & word, game.Text("lblStatus"))
            Assert.Equal(1, game.Value("WrongCount"))
            ' Waits for the scoreboard so the round has finished before the form is disposed.
            game.PumpUntil(Function() game.Text("lblScore") <> "")
        End Using
    End Sub

    <Fact>
    Public Sub RoundAtLevelOneScoresARightAndAWrongWord()
        Using game As New Game()
            game.Start(1, 2)

            ' The answer is padded with spaces and upper-cased, yet it still scores as correct.
            game.Answer(" " & game.AskedWord().ToUpper() & " ")
            Assert.Equal("CORRECT", game.Text("lblStatus"))
            Assert.Equal(1, game.Value("FaceType"))

            Dim second = game.AskedWord()
            game.Answer(second & "x")
            game.Answer(second & "x")
            Assert.Equal("Incorrect. Correct spelling: " & second, game.Text("lblStatus"))
            Assert.Equal(2, game.Value("FaceType"))
            ' The scoreboard stays blank until the round's last word has been handled.
            Assert.Equal("", game.Text("lblScore"))

            game.PumpUntil(Function() game.Text("lblScore") <> "")
            ' One right answer out of two words gives 1 / 2 = 50%.
            Assert.Equal(String.Join(Environment.NewLine, "SCOREBOARD", "", "Words: 2", "Correct: 1", "Wrong: 1", "Percent: 50%"),
                         game.Text("lblScore"))
        End Using
    End Sub

    <Fact>
    Public Sub ScoreboardCountsTheWordsPlayedWhenTheListIsShorterThanAskedFor()
        Dim list = IO.File.ReadAllLines("spell1.dat")
        ' Replaces the level-one list with a single word, so ten words are asked for but only one
        ' can be played; the Finally block restores the original list.
        IO.File.WriteAllLines("spell1.dat", {"cat"})
        Try
            Using game As New Game()
                game.Start(1, 10)
                game.Answer(game.AskedWord())
                game.PumpUntil(Function() game.Text("lblScore") <> "")
                Assert.Equal(String.Join(Environment.NewLine, "SCOREBOARD", "", "Words: 1", "Correct: 1", "Wrong: 0", "Percent: 100%"),
                             game.Text("lblScore"))
            End Using
        Finally
            IO.File.WriteAllLines("spell1.dat", list)
        End Try
    End Sub

    <Fact>
    Public Sub StartClearsTheFaceOfTheLastRound()
        Using game As New Game()
            game.Start(4, 1)
            game.Answer(game.AskedWord())
            game.PumpUntil(Function() game.Text("lblScore") <> "")
            Dim painted As New List(Of Integer)
            ' Records FaceType at every repaint so the test can check that a blank face (0) is
            ' drawn after the new Start.
            AddHandler CType(game.Value("drawPanel"), Panel).Paint, Sub(sender, e) painted.Add(CInt(game.Value("FaceType")))

            game.Start(4, 1)
            game.AskedWord()
            Assert.Contains(0, painted)
        End Using
    End Sub

    <Fact>
    Public Sub StartSelectsEveryWordAskedForInStepsOfOneSize()
        Dim list = IO.File.ReadAllLines("spell1.dat")
        Dim steps As New HashSet(Of Integer)
        Using game As New Game()
            For click = 1 To 200
                game.Start(1, 10)
                ' Maps each selected word back to its line in the list; -1 would mean the word is
                ' not in the file.
                Dim indices = CType(game.Value("SelectedWords"), List(Of String)).Select(Function(w) Array.IndexOf(list, w)).ToList()

                Assert.Equal(10, indices.Count)
                Assert.DoesNotContain(-1, indices)
                Dim stepSize = indices(1) - indices(0)
                Assert.Equal(CInt(game.Value("SkipValue")), stepSize)
                ' Every pair of neighbouring selections must lie exactly SkipValue lines apart.
                Assert.All(Enumerable.Range(1, 9), Sub(i) Assert.Equal(stepSize, indices(i) - indices(i - 1)))
                steps.Add(stepSize)
                If steps.Count = 4 Then Exit For
                ' Start stays off until the round's first word is asked.
                game.AskedWord()
            Next
            ' Passes only if four different step sizes turn up within 200 starts.
            Assert.Equal(4, steps.Count)
        End Using
    End Sub

End Class
