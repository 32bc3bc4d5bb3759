' Runs a timed spelling quiz. The Start handler reads the word count, loads the word file for the
' chosen level and picks an evenly spaced run of words, then hands control to NextWord. NextWord
' flashes each word for a time that depends on the level and then shows the answer box. The Submit
' handler compares the answer, counts retries against MaxRetries and calls NextWord again after a
' pause. Shared fields carry the round's state between these async handlers, and FaceType tells
' the panel's Paint handler which face to draw.
Partial Public Class Form1

    Private WordList As New List(Of String)()
    Private CurrentWord As String = ""
    Private CurrentIndex As Integer = 0
    Private CorrectCount As Integer = 0
    Private WrongCount As Integer = 0
    ''' <summary>
    ''' Set by LoadWords; a word is scored wrong once AttemptCount exceeds it.
    ''' </summary>
    Private MaxRetries As Integer = 0
    ''' <summary>
    ''' Counts wrong answers for the current word and is reset to 0 by NextWord.
    ''' </summary>
    Private AttemptCount As Integer = 0
    ''' <summary>
    ''' Overwritten from the text box on each Start and clamped to 1 through 10.
    ''' </summary>
    Private NumberOfWords As Integer = 10
    ''' <summary>
    ''' Step between picked words, chosen in BuildExercise as 1 to 4.
    ''' </summary>
    Private SkipValue As Integer = 1
    Private SelectedWords As New List(Of String)()
    Private RandomGen As New Random()
    ''' <summary>
    ''' 0 leaves the panel blank, 1 draws the happy face and 2 draws the sad face.
    ''' </summary>
    Private FaceType As Integer = 0

    Public Sub New()
        Me.Text = "Spelling Bee"
        Me.Size = New Size(900, 650)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.Font = New Font("Consolas", 11)
        CreateControls()
    End Sub

    ''' <summary>
    ''' Assigns the control fields, so it must run before any handler uses them; the answer box and
    ''' Submit stay hidden until the first word has been shown.
    ''' </summary>
    Private Sub CreateControls()

        lblTitle = New Label()
        lblTitle.Text = "SPELLING BEE"
        lblTitle.Font = New Font("Segoe UI", 18, FontStyle.Bold)
        lblTitle.AutoSize = True
        lblTitle.Location = New Point(20, 20)

        cboLevel = New ComboBox()
        cboLevel.DropDownStyle = ComboBoxStyle.DropDownList
        cboLevel.Location = New Point(25, 80)
        cboLevel.Width = 220
        cboLevel.Items.Add("1 - Beginning")
        cboLevel.Items.Add("2 - Intermediate")
        cboLevel.Items.Add("3 - Average")
        cboLevel.Items.Add("4 - Advanced")
        cboLevel.Items.Add("5 - Speed Reader")
        cboLevel.SelectedIndex = 0

        txtWordCount = New TextBox()
        txtWordCount.Location = New Point(25, 120)
        txtWordCount.Width = 80
        txtWordCount.Text = "10"

        btnStart = New Button()
        btnStart.Text = "Start"
        btnStart.AutoSize = True
        btnStart.Location = New Point(25, 160)
        AddHandler btnStart.Click, AddressOf btnStart_Click

        lblWord = New Label()
        lblWord.Font = New Font("Segoe UI", 20, FontStyle.Bold)
        lblWord.AutoSize = False
        lblWord.TextAlign = ContentAlignment.MiddleCenter
        lblWord.Location = New Point(300, 60)
        lblWord.Size = New Size(500, 60)

        txtAnswer = New TextBox()
        txtAnswer.Location = New Point(300, 150)
        txtAnswer.Width = 300
        txtAnswer.Visible = False

        btnSubmit = New Button()
        btnSubmit.Text = "Submit"
        btnSubmit.AutoSize = True
        btnSubmit.Location = New Point(620, 148)
        btnSubmit.Visible = False
        AddHandler btnSubmit.Click, AddressOf btnSubmit_Click

        lblStatus = New Label()
        lblStatus.Location = New Point(300, 200)
        lblStatus.Size = New Size(500, 40)
        lblStatus.Font = New Font("Segoe UI", 11, FontStyle.Bold)

        lblScore = New Label()
        lblScore.Location = New Point(25, 220)
        lblScore.Size = New Size(200, 200)

        drawPanel = New Panel()
        drawPanel.Location = New Point(250, 270)
        drawPanel.Size = New Size(500, 300)
        drawPanel.BorderStyle = BorderStyle.FixedSingle
        AddHandler drawPanel.Paint, AddressOf drawPanel_Paint

        Me.Controls.Add(lblTitle)
        Me.Controls.Add(cboLevel)
        Me.Controls.Add(txtWordCount)
        Me.Controls.Add(btnStart)
        Me.Controls.Add(lblWord)
        Me.Controls.Add(txtAnswer)
        Me.Controls.Add(btnSubmit)
        Me.Controls.Add(lblStatus)
        Me.Controls.Add(lblScore)
        Me.Controls.Add(drawPanel)

    End Sub

    ''' <summary>
    ''' Refills WordList and sets MaxRetries for the chosen level. Levels 4 and 5 share the same
    ''' list and retry count.
    ''' </summary>
    Private Sub LoadWords()
        WordList.Clear()

        ' Combo index 0 to 4 maps to level 1 to 5.
        Dim level As Integer = cboLevel.SelectedIndex + 1
        Dim fileName As String

        Select Case level
            Case 1
                fileName = "spell1.dat"
                ' Level 1 ends the word on the first wrong answer and level 2 allows two tries.
                MaxRetries = 0
            Case 2
                fileName = "spell2.dat"
                MaxRetries = 1
            Case 3
                fileName = "spell3.dat"
                MaxRetries = 2
            Case Else
                fileName = "spell4.dat"
                MaxRetries = 2
        End Select

        ' The relative name is resolved against the working directory, and a missing file leaves
        ' WordList empty, which btnStart_Click reports before stopping.
        If IO.File.Exists(fileName) Then
            ' Each line, blank ones included, becomes one word.
            WordList.AddRange(IO.File.ReadAllLines(fileName))
        End If

    End Sub

    Private Sub BuildExercise()
        SelectedWords.Clear()

        ' The upper bound of Next is exclusive, so the step is 1 to 4.
        SkipValue = RandomGen.Next(1, 5)
        ' The start leaves room for every requested word at this step, and Math.Max keeps the upper
        ' bound at 1 or more when the list is too short for that. With 50 words, 10 requested and
        ' step 4, the start falls in 0 to 13, so the last word is at 49 at most.
        Dim Start As Integer = RandomGen.Next(0, Math.Max(1, WordList.Count - (NumberOfWords - 1) * SkipValue))

        ' On a short list the loop reaches the end first and fewer words are picked: with 20
        ' words, 10 requested and step 4, the bound is 1, Start is 0, and only indexes 0, 4, 8, 12
        ' and 16 are taken.
        For i As Integer = Start To WordList.Count - 1 Step SkipValue
            SelectedWords.Add(WordList(i))
            If SelectedWords.Count >= NumberOfWords Then Exit For
        Next
    End Sub

    Private Sub ShowFinalScore()
        Dim Percent As Integer = 0
        If SelectedWords.Count > 0 Then
            ' The percentage is taken over the words actually picked, and CInt rounds: 7 of 9
            ' gives 77.78, shown as 78.
            Percent = CInt((CorrectCount / SelectedWords.Count) * 100)
        End If

        lblScore.Text = "SCOREBOARD" & Environment.NewLine & Environment.NewLine &
                        "Words: " & SelectedWords.Count & Environment.NewLine &
                        "Correct: " & CorrectCount & Environment.NewLine &
                        "Wrong: " & WrongCount & Environment.NewLine &
                        "Percent: " & Percent & "%"
        ' Repaints with whatever FaceType the last answer left.
        drawPanel.Invalidate()
    End Sub

    Private Sub drawPanel_Paint(sender As Object, e As PaintEventArgs)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        Select Case FaceType
            Case 1
                ' With radius 80, the circle spans 170 to 330 across and 50 to 210 down inside the
                ' 500 by 300 panel.
                DrawHappyFace(e.Graphics, New Point(250, 130), 80)
            Case 2
                DrawSadFace(e.Graphics, New Point(250, 130), 80)
        End Select
    End Sub

    ''' <summary>
    ''' Only the outline scales with r; the eyes, nose and mouth use fixed offsets.
    ''' </summary>
    Private Sub DrawHappyFace(g As Drawing.Graphics, center As Point, r As Integer)
        g.DrawEllipse(Pens.Black, center.X - r, center.Y - r, r * 2, r * 2)
        g.FillEllipse(Brushes.Black, center.X - 35, center.Y - 20, 10, 10)
        g.FillEllipse(Brushes.Black, center.X + 25, center.Y - 20, 10, 10)
        g.DrawLine(Pens.Black, center.X, center.Y - 5, center.X, center.Y + 25)
        ' Angles run clockwise from the positive x axis, so 0 to 180 draws the lower half of the
        ' ellipse as a smile.
        g.DrawArc(Pens.Black, center.X - 40, center.Y, 80, 50, 0, 180)
    End Sub

    Private Sub DrawSadFace(g As Drawing.Graphics, center As Point, r As Integer)
        g.DrawEllipse(Pens.Black, center.X - r, center.Y - r, r * 2, r * 2)
        g.FillEllipse(Brushes.Black, center.X - 35, center.Y - 20, 10, 10)
        g.FillEllipse(Brushes.Black, center.X + 25, center.Y - 20, 10, 10)
        g.DrawLine(Pens.Black, center.X, center.Y - 5, center.X, center.Y + 25)
        ' Starting at 180 draws the upper half as a frown, placed 30 pixels lower than the smile.
        g.DrawArc(Pens.Black, center.X - 40, center.Y + 30, 80, 50, 180, 180)
        ' The triangle's base lies 80 above the center, level with the top of the circle when r is
        ' 80, and its apex is 180 above the center.
        Dim hat As Point() = {
            New Point(center.X - 90, center.Y - 80),
            New Point(center.X + 90, center.Y - 80),
            New Point(center.X, center.Y - 180)
        }
        g.DrawPolygon(Pens.Black, hat)
    End Sub

    ''' <summary>
    ''' Async Sub lets the awaited delays keep the form responsive between words.
    ''' </summary>
    Private Async Sub btnStart_Click(sender As Object, e As EventArgs)
        CorrectCount = 0
        WrongCount = 0
        FaceType = 0
        ' Clears the face left over from the previous round.
        drawPanel.Invalidate()

        ' On a failed parse NumberOfWords becomes 0, which the clamp raises to 1, so "abc" gives 1
        ' word and "25" gives 10.
        Integer.TryParse(txtWordCount.Text, NumberOfWords)
        If NumberOfWords > 10 Then NumberOfWords = 10
        If NumberOfWords < 1 Then NumberOfWords = 1

        LoadWords()
        If WordList.Count = 0 Then
            MessageBox.Show("No spelling words found.")
            Return
        End If
        BuildExercise()
        ' Starts at -1 because NextWord increments before reading.
        CurrentIndex = -1
        Await NextWord()
    End Sub

    Private Async Function NextWord() As Task
        CurrentIndex += 1

        If CurrentIndex >= SelectedWords.Count Then
            ShowFinalScore()
            btnStart.Enabled = True
            Return
        End If

        CurrentWord = SelectedWords(CurrentIndex)
        AttemptCount = 0
        ' Start and Submit stay off until the word is asked, so no second round or answer runs
        ' alongside this one.
        btnStart.Enabled = False
        btnSubmit.Enabled = False
        lblStatus.Text = "Get Ready..."
        lblWord.Text = ""

        'show the word
        Await Task.Delay(800)
        lblWord.Text = CurrentWord
        ' Read again for each word, so changing the level mid-round changes only the display time,
        ' not the word list or MaxRetries.
        Dim level As Integer = cboLevel.SelectedIndex + 1
        ' Level 1 shows for 1500 ms, level 2 for 631 ms and level 3 for 380 ms; levels 4 and 5
        ' compute to 265 and 201 ms and are raised to 300.
        Dim time As Integer = CInt(1500 / Math.Pow(level, 1.25))
        If time < 300 Then time = 300
        Await Task.Delay(time)
        lblWord.Text = ""
        txtAnswer.Visible = True
        btnSubmit.Visible = True
        txtAnswer.Clear()
        ' Start is enabled again here, so a new round can begin while an answer is pending; it
        ' resets the counts and rebuilds the word list.
        btnStart.Enabled = True
        btnSubmit.Enabled = True
        txtAnswer.Focus()
    End Function

    Private Async Sub btnSubmit_Click(sender As Object, e As EventArgs)

        Dim Answer As String = txtAnswer.Text.Trim()

        ' Surrounding spaces are trimmed and case is ignored, so " Apple " matches "apple".
        If String.Equals(Answer, CurrentWord, StringComparison.OrdinalIgnoreCase) Then
            CorrectCount += 1
            lblStatus.Text = "CORRECT"
            FaceType = 1
            drawPanel.Invalidate()
            ' Both buttons stay off during the pause so the same answer can't be counted twice.
            btnStart.Enabled = False
            btnSubmit.Enabled = False
            Await Task.Delay(1000)
            Await NextWord()
        Else
            Beep()
            AttemptCount += 1
            ' At level 2, the first miss makes AttemptCount 1 and allows a retry, and the second
            ' miss makes it 2, which scores the word wrong; at level 1 the first miss is final.
            If AttemptCount > MaxRetries Then
                WrongCount += 1
                lblStatus.Text = "Incorrect. Correct spelling: " & CurrentWord
                FaceType = 2
                drawPanel.Invalidate()
                btnStart.Enabled = False
                btnSubmit.Enabled = False
                Await Task.Delay(2000)
                Await NextWord()
            Else
                lblStatus.Text = "Incorrect. Please try again."
                ' Selecting the old text lets the next keystrokes replace it.
                txtAnswer.SelectAll()
                txtAnswer.Focus()
            End If
        End If
    End Sub

End Class
