''' <summary>
''' Starts Tetrix as the program does (My.Forms.Main) and reaches Main's private members by
''' reflection. Files go to a temporary folder; modal dialogs are answered as a user would.
''' </summary>
Module Game
    ''' <summary>
    ''' A new folder name per test run, so runs don't share saved games or score tables; Start and
    ''' BestScores both point their files into it.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "tetrix-tests-" & Guid.NewGuid.ToString("N"))
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>Shows the main window; the first box of the start (the load error when no game is saved) gets answer.</summary>
    Function Start(Optional ByVal answer As DialogResult = DialogResult.OK) As Tetrix.Main
        ' Set before the form is created, so start-up code reading XDG_CONFIG_HOME already sees
        ' Dir.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Dir)
        ' My.Forms is a non-public shared property of the VB My.MyProject class, hence the
        ' reflection.
        Dim forms As Object = GetType(Tetrix.Main).Assembly.GetType("Tetrix.My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        ' The default instance is made anew once the last was disposed, so each Start after a
        ' Close gets a fresh window.
        Dim main As Tetrix.Main = forms.GetType.GetProperty("Main").GetValue(forms)
        ' Armed before Show because the first box opens modally inside Show; the timer's ticks
        ' answer it from within that dialog's loop.
        Reply(Sub(f) f.DialogResult = answer)
        main.Show()
        Member(main, "BestScoreConf").SetBaseDir(Dir)
        Return main
    End Function

    ''' <summary>Answers the next modal dialogs in turn, from a timer that runs inside their loops.</summary>
    Function Reply(ByVal ParamArray answers() As Action(Of Form)) As Timer
        Dim t As New Timer With {.Interval = 50}
        Dim done As New List(Of Form)
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Modal AndAlso Not done.Contains(f) Then
                                       done.Add(f)
                                       ' With two answers, the first dialog makes done.Count 1 and
                                       ' gets answers(0); the second makes it 2, which disposes
                                       ' the timer so no later tick runs, and gets answers(1).
                                       If done.Count = answers.Length Then t.Dispose()
                                       answers(done.Count - 1)(f)
                                       Exit Sub
                                   End If
                               Next
                           End Sub
        t.Start()
        ' Otherwise it keeps ticking and answers the next modal form, so callers expecting no
        ' dialog dispose it.
        Return t
    End Function

    Function Member(ByVal o As Object, ByVal name As String) As Object
        Dim f As FieldInfo = o.GetType.GetField(name, Flags)
        ' Fields first, then properties; a name that is neither throws NullReferenceException.
        If f Is Nothing Then Return o.GetType.GetProperty(name, Flags).GetValue(o)
        Return f.GetValue(o)
    End Function

    Sub SetMember(ByVal o As Object, ByVal name As String, ByVal value As Object)
        Dim f As FieldInfo = o.GetType.GetField(name, Flags)
        ' ChangeType lets tests pass Integer literals to narrower fields, e.g. 5 for
        ' FinishedLines, read back as a Short.
        f.SetValue(o, Convert.ChangeType(value, f.FieldType))
    End Sub

    Function Run(ByVal o As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return o.GetType.GetMethod(name, Flags).Invoke(o, args)
    End Function

    Function Status(ByVal main As Tetrix.Main) As String
        Return Member(main, "GameStatus").ToString
    End Function

    Sub KeyDown(ByVal main As Tetrix.Main, ByVal key As Keys)
        Run(main, "Main_KeyDown", main, New KeyEventArgs(key))
    End Sub

    Sub KeyUp(ByVal main As Tetrix.Main, ByVal key As Keys)
        Run(main, "Main_KeyUp", main, New KeyEventArgs(key))
    End Sub

    Sub Tick(ByVal main As Tetrix.Main)
        ' Invoked directly, so a step happens whether or not the form's own timer is enabled.
        Run(main, "Timer_Tick", Nothing, Nothing)
    End Sub

    ''' <summary>The cells of a square list: FallingSquares, StillSquares or PreviewSquares.</summary>
    Function Cells(ByVal main As Tetrix.Main, Optional ByVal list As String = "FallingSquares") As List(Of Point)
        Dim result As New List(Of Point)
        For Each s As Object In Member(main, list)
            result.Add(Member(s, "Position"))
        Next
        Return result
    End Function

    Function Moved(ByVal cells As List(Of Point), ByVal dx As Integer, ByVal dy As Integer) As List(Of Point)
        Return cells.ConvertAll(Function(p) p + New Size(dx, dy))
    End Function

    ''' <summary>Adds settled squares on the given cells.</summary>
    Sub Settle(ByVal main As Tetrix.Main, ByVal ParamArray cells() As Point)
        Dim squareType As Type = GetType(Tetrix.Main).GetNestedType("Square", BindingFlags.NonPublic)
        For Each p As Point In cells
            ' Added with no overlap check; every square gets 0 as its Byte argument.
            Member(main, "StillSquares").Add(Activator.CreateInstance(squareType, p, CByte(0)))
        Next
    End Sub

    Function Row(ByVal y As Integer) As Point()
        Return Array.ConvertAll(Of Integer, Point)(Enumerable.Range(0, 10).ToArray, Function(x) New Point(x, y))
    End Function

    ''' <summary>Ticks until the falling piece settles.</summary>
    Sub Drop(ByVal main As Tetrix.Main)
        Dim still As Integer = Member(main, "StillSquares").Count
        ' Ends when the count of settled squares changes, or once the game is no longer Playing,
        ' so an ended game cannot loop forever.
        Do While Member(main, "StillSquares").Count = still AndAlso Status(main) = "Playing"
            Tick(main)
        Loop
    End Sub

    Sub SaveBestScores(ByVal ParamArray lines() As Integer)
        Dim table As New List(Of Tetrix.Main.TabEntry)
        For Each l As Integer In lines
            table.Add(New Tetrix.Main.TabEntry("hráč " & l, l, New Date(2009, 7, 18)))
        Next
        BestScores.Save(table)
    End Sub

    Function BestScores() As Tetrix.Configuration
        Dim conf As New Tetrix.Configuration("Tetrix", "bestScore.bin")
        conf.SetBaseDir(Dir)
        Return conf
    End Function
End Module
