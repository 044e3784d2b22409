''' <summary>
''' Runs a falling-block puzzle game in one form: a timer drops the active piece, the keyboard
''' moves, rotates and fast-drops it, and full rows are cleared and counted. GameStatus is the
''' central switch; setting it starts or stops the timer and repaints, and the paint, key and close
''' handlers each check it first. The board is kept as lists of Square cells: FallingSquares holds
''' the active piece, StillSquares the landed cells, and PreviewSquares the next piece. Piece shapes
''' come from the Shapes bit table through ShapeCells. On load, an unfinished game can be resumed
''' from a file and is saved back on close. A top-ten table of cleared lines is kept in a second
''' file.
''' </summary>
Public Class Main

#Region " Nastavenia hry "
    ''' <summary>
    ''' Empty is the state before any game is running; the paint handlers show the field and the
    ''' preview only in Playing, plus Paused for the preview.
    ''' </summary>
    Private Enum Status As Byte
        Empty = 0
        GameOver = 1
        Paused = 2
        Playing = 3
    End Enum
    Dim rnd As New Random
    Private _GameStatus As Status   'spravanie objektov trieda hry
    ''' <summary>
    ''' Every status change goes through this setter so the timer, the fast-drop flag and both
    ''' surfaces stay in step; Main_Load sets it before pnlField could be painted, so pnlField must
    ''' already exist when it first runs.
    ''' </summary>
    Private Property GameStatus As Status   'spravanie objektov trieda hry
        Get
            Return _GameStatus
        End Get
        Set(ByVal value As Status)
            _GameStatus = value
            Select Case value
                Case Status.Empty, Status.GameOver, Status.Paused
                    Timer.Enabled = False
                Case Status.Playing
                    ' Interval is reapplied on each resume because a fast drop may have left
                    ' Timer.Interval at 40 ms.
                    Timer.Interval = Interval
                    Timer.Enabled = True
            End Select
            ' Clearing the flag here means a Down key still held across a pause or new game does
            ' not block the next fast drop.
            isKeyDown = False
            pnlField.Invalidate()
            Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' True while Down is held, so repeated KeyDown events from key auto-repeat start the fast drop
    ''' only once.
    ''' </summary>
    Private isKeyDown As Boolean


#End Region
#Region " Cast pre manualne kreslenie "
    ''' <summary>
    ''' One brush per piece type; Square.Type indexes it, so types must stay in 0..6.
    ''' </summary>
    Private SqBrushes(6) As SolidBrush
    ''' <summary>
    ''' Index 0 is translucent black for the bottom and right edges of a cell, index 1 translucent
    ''' white for the top and left, which gives each cell a bevel.
    ''' </summary>
    Private SqPens(1) As Pen
    Private FontFml As FontFamily
    Private SmallFnt, BigFnt As Font
    Private StrFmt As StringFormat
    Private BgPath As Drawing2D.GraphicsPath
    ''' <summary>
    ''' One path per preview cell; the paths are filled and reset on every paint.
    ''' </summary>
    Private SqPath(3) As Drawing2D.GraphicsPath
    Private TextPath As Drawing2D.GraphicsPath
    Private SqSize, FldSize As Size
#End Region
#Region " Nastavenie formu "
    Private GraphicsInitialized As Boolean = False

    ''' <summary>
    ''' Builds the drawing objects once and sizes the form around the field. With a 10 x 20 field of
    ''' 20 px cells the panel is 200 x 400, the strip below it is 4 * 20 + 20 = 100 px, and the
    ''' client area is 200 x 500. GraphicsInitialized is set last so the paint and resize handlers
    ''' skip work until everything exists.
    ''' </summary>
    Private Sub InitializeGraphics()
        FldSize = New Size(10, 20)
        SqSize = New Size(20, 20)
        Dim colors() As Color = {Color.DeepSkyBlue, Color.Gold, Color.MediumOrchid, Color.LimeGreen, Color.Crimson, Color.RoyalBlue, Color.DarkOrange}
        For i As Integer = 0 To 6
            SqBrushes(i) = New SolidBrush(colors(i))
        Next
        SqPens(0) = New Pen(Color.FromArgb(64, 0, 0, 0))
        SqPens(1) = New Pen(Color.FromArgb(128, 255, 255, 255))
        FontFml = FontFamily.GenericSansSerif
        StrFmt = New StringFormat
        BigFnt = New Font(FontFml, 20, FontStyle.Bold)
        SmallFnt = New Font(FontFml, 10)
        BgPath = New Drawing2D.GraphicsPath
        For i As Integer = 0 To 3
            SqPath(i) = New Drawing2D.GraphicsPath
        Next
        TextPath = New Drawing2D.GraphicsPath
        pnlField.Bounds = New Rectangle(0, 0, FldSize.Width * SqSize.Width, FldSize.Height * SqSize.Height)
        ' The strip below the field holds the 4 x 4 preview with 10 px around it.
        Dim stripHeight As Integer = 4 * SqSize.Height + 20
        ClientSize = New Size(pnlField.Width, pnlField.Height + stripHeight)
        ' Keeps the menu button 5 px from the bottom-right corner of the client area.
        btnMenu.Location = New Point(ClientSize.Width - btnMenu.Width - 5, ClientSize.Height - btnMenu.Height - 5)
        Glass.Setup(Me, 0, 0, stripHeight, 0, BackColor)
        GraphicsInitialized = True
    End Sub
    Private Sub btnMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu.Click
        btnMenu.ContextMenuStrip.Show(btnMenu, 0, btnMenu.Height)
    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Close()
    End Sub
    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("Tetrix" + vbCrLf + vbCrLf + "Verzia:" + vbTab + "1.0.0 (18.07.2009)" + vbCrLf + "Autor:" + vbTab + "Peter Vzor (vzor.example)", MsgBoxStyle.OkOnly, "O hre")
    End Sub
    ''' <summary>
    ''' Reloads the table from disk before showing it, so the dialog gets the latest saved entries.
    ''' </summary>
    Private Sub mnuBestScore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBestScore.Click
        BestScoreLoad()
        Dim bs As New BestScore
        bs.BestScoreDataFromMain = BestScoreData
        bs.ShowDialog()
        bs.Dispose()
    End Sub
    ''' <summary>
    ''' Toggles only between Playing and Paused; in Empty or GameOver the menu item does nothing.
    ''' </summary>
    Private Sub mnuPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPause.Click
        If GameStatus = Status.Playing Then
            GameStatus = Status.Paused
        ElseIf GameStatus = Status.Paused Then
            GameStatus = Status.Playing
        End If
    End Sub
    Private Sub mnuNewGame_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewGame.Click
        GameStatus = Status.Empty
        NewGame()
    End Sub
    ''' <summary>
    ''' Keys act only while Playing. Left and Right shift the piece one column, Up rotates, and Down
    ''' starts a fast drop. The field is repainted after any key, even one that did not move
    ''' anything.
    ''' </summary>
    Private Sub Main_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If GameStatus = Status.Playing Then
            Select Case e.KeyCode
                Case Keys.Left
                    MoveSquares(New Point(-1, 0))
                Case Keys.Right
                    MoveSquares(New Point(1, 0))
                Case Keys.Up
                    ' Mod 4 cycles through the four phases, so phase 3 becomes phase 0;
                    ' RotateSquares leaves ObjectPhase unchanged if the turned piece would
                    ' collide.
                    RotateSquares((ObjectPhase + 1) Mod 4, False)
                Case Keys.Down
                    If Not isKeyDown Then
                        isKeyDown = True
                        ' The 40 ms interval drives the fast drop; calling Timer_Tick directly
                        ' moves the piece at once instead of waiting for the first tick.
                        Timer.Interval = 40
                        Timer_Tick(Nothing, Nothing)
                    End If
            End Select
            pnlField.Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' Releasing Down restores the level's speed. P and N are handled on key release and regardless
    ''' of status, so they work from the paused or game-over screens too.
    ''' </summary>
    Private Sub Main_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If GameStatus = Status.Playing AndAlso _
           e.KeyCode = Keys.Down Then
            isKeyDown = False
            Timer.Interval = Interval
        End If
        Select Case e.KeyCode
            Case Keys.P
                mnuPause.PerformClick()
            Case Keys.N
                mnuNewGame.PerformClick()
        End Select
    End Sub
    ''' <summary>
    ''' Forwards key presses that reach the menu button to the game's key handler, so play continues
    ''' while the button has focus.
    ''' </summary>
    Private Sub btnMenu_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles btnMenu.PreviewKeyDown
        Main_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(e.KeyCode))
    End Sub
    ''' <summary>
    ''' Losing focus pauses a running game so the piece does not keep falling unattended.
    ''' </summary>
    Private Sub Main_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus, btnMenu.LostFocus
        If GameStatus = Status.Playing Then
            GameStatus = Status.Paused
        End If
    End Sub
#End Region
#Region " Vykreslovanie objektov "
    ''' <summary>
    ''' MyPanel is double-buffered, which keeps the field from flickering on the frequent
    ''' invalidations.
    ''' </summary>
    Private WithEvents pnlField As MyPanel
    ''' <summary>
    ''' While Playing, the field is cleared to white and every landed and falling cell is drawn.
    ''' Otherwise it shows silver with a pause or game-over message, and game over also shows the
    ''' line count.
    ''' </summary>
    Private Sub pnlField_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlField.Paint
        If Not GraphicsInitialized Then Exit Sub
        Dim G As Graphics = e.Graphics
        If GameStatus = Status.Playing Then
            G.Clear(Drawing.Color.White)
            Dim sq As Square
            For Each sq In StillSquares
                DrawSquare(sq, G)
            Next
            For Each sq In FallingSquares
                DrawSquare(sq, G)
            Next
        Else
            G.Clear(System.Drawing.Color.Silver)
            If GameStatus = Status.Paused Then
                G.DrawString("pauza", BigFnt, Brushes.White, 10, 40)
            ElseIf GameStatus = Status.GameOver Then
                G.DrawString("koniec hry", BigFnt, Brushes.White, 10, 40)
                G.DrawString("počet riadkov: " & FinishedLines, SmallFnt, Brushes.White, 30, 90)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The offsets let the same routine draw cells outside the field. Cell (3, 5) with 20 px cells
    ''' fills the rectangle from (60, 100), and its dark bottom edge runs along y = 119 from x = 60
    ''' to 79.
    ''' </summary>
    Private Sub DrawSquare(ByVal s As Square, ByVal G As Graphics, Optional ByVal offsetX As Integer = 0, Optional ByVal offsetY As Integer = 0)
        G.FillRectangle(SqBrushes(s.Type), offsetX + s.Position.X * SqSize.Width, offsetY + s.Position.Y * SqSize.Height, SqSize.Width, SqSize.Height)
        G.DrawLine(SqPens(0), offsetX + s.Position.X * SqSize.Width, offsetY + s.Position.Y * SqSize.Height + (SqSize.Height - 1), offsetX + s.Position.X * SqSize.Width + (SqSize.Width - 1), offsetY + s.Position.Y * SqSize.Height + (SqSize.Height - 1))
        G.DrawLine(SqPens(0), offsetX + s.Position.X * SqSize.Width + (SqSize.Width - 1), offsetY + s.Position.Y * SqSize.Height, offsetX + s.Position.X * SqSize.Width + (SqSize.Width - 1), offsetY + s.Position.Y * SqSize.Height + (SqSize.Height - 1))
        G.DrawLine(SqPens(1), offsetX + s.Position.X * SqSize.Width, offsetY + s.Position.Y * SqSize.Height, offsetX + s.Position.X * SqSize.Width + (SqSize.Width - 1), offsetY + s.Position.Y * SqSize.Height)
        G.DrawLine(SqPens(1), offsetX + s.Position.X * SqSize.Width, offsetY + s.Position.Y * SqSize.Height, offsetX + s.Position.X * SqSize.Width, offsetY + s.Position.Y * SqSize.Height + (SqSize.Height - 1))
    End Sub
    ''' <summary>
    ''' Draws the next-piece preview and the line counter in the strip under the field, at OffsetY =
    ''' 20 * 20 + 10 = 410. Each preview cell is an 18 px square inset by 1 px. Behind the cells, a
    ''' white outline is built from 24 px squares that reach 2 px past each cell; the winding fill
    ''' merges the overlapping squares into one shape.
    ''' </summary>
    Private Sub Main_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If Not GraphicsInitialized Then Exit Sub
        Glass.FormPaint()
        If GameStatus = Status.Playing Or GameStatus = Status.Paused Then
            Dim G As Graphics = e.Graphics
            Dim OffsetX As Integer = 10 'Ofset od okraju okna
            Dim OffsetY As Integer = FldSize.Height * SqSize.Height + 10 'Ofset od hracej plochy
            G.SmoothingMode = Drawing2D.SmoothingMode.HighQuality 'Aby boli hrany okrajov plynule
            'Vykreslenie pozadia nasledujucich objektov
            BgPath.FillMode = Drawing2D.FillMode.Winding  'Aby sa cesty spojili do jednej :-/
            For i As Integer = 0 To 3 'Vytvorte cestu pozadia (i = index objektu) (i,j = index stvorca)
                With PreviewSquares(i)
                    SqPath(i).AddRectangle(New Drawing.Rectangle(OffsetX + 1 + .Position.X * SqSize.Width, OffsetY + 1 + .Position.Y * SqSize.Height, SqSize.Width - 2, SqSize.Height - 2))
                    'ak sa kazdy stvorec offsetne, splynu hned na konci
                    'Okrem toho vytvorim cestu troches vacsiu v pozadi ake bude kazdemu chybnat do okraju
                    BgPath.AddRectangle(New Drawing.Rectangle(-2 + OffsetX + .Position.X * SqSize.Width, -2 + OffsetY + .Position.Y * SqSize.Height, SqSize.Width + 4, SqSize.Height + 4))
                End With
            Next
            G.FillPath(Drawing.Brushes.White, BgPath) 'Vykreslite pozadie stvorcov
            ' The paths are fields reused on every paint, so they must be reset after filling, or
            ' figures from earlier frames would pile up.
            BgPath.Reset()
            'Vykreslenie stvorcov
            For i As Integer = 0 To 3
                G.FillPath(SqBrushes(PreviewSquares(i).Type), SqPath(i))
                SqPath(i).Reset()
            Next

            'Vykresleni textov
            'Text: riadky
            TextPath.AddString("Riadky", FontFml, 0, 14, New Point(4 * SqSize.Width + 20, OffsetY), StrFmt)
            'Text: pocet riadkov
            TextPath.AddString(CStr(FinishedLines), FontFml, 0, 28, New Point(4 * SqSize.Width + 20, OffsetY + 25), StrFmt)
            G.FillPath(Drawing.Brushes.White, TextPath)
            TextPath.Reset()
        End If
    End Sub
    Private Sub Main_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Not GraphicsInitialized Then Exit Sub
        Glass.Reset()
    End Sub
#End Region
#Region " Startovanie a ukoncovanie hry "
    ''' <summary>
    ''' GameConf stores the unfinished game per user; BestScoreConf stores the shared best-score
    ''' table in the common application data folder and also asks for access-rights errors to be
    ''' reported.
    ''' </summary>
    Private GameConf, BestScoreConf As Configuration
    ''' <summary>
    ''' Holds the nine saved values in a fixed order; GameSave and GameLoad must use the same
    ''' indices.
    ''' </summary>
    Private GameData As ArrayList 'HRa
    Private BestScoreData As List(Of TabEntry) 'STa
#Region " Hra "
    Private StillSquares As List(Of Square) 'skladka
    Private FallingSquares As List(Of Square) 'padajuci objekt
    Private PreviewSquares As List(Of Square)
    ''' <summary>
    ''' Top-left corner of the 4 x 4 shape box in field cells; rotation places the shape's cells
    ''' relative to it.
    ''' </summary>
    Private ObjectPos As Point
    Private ObjectType As Byte
    Private ObjectPhase As Byte
    Private NextObjectType As Byte
    Private FinishedLines As Int16
    ''' <summary>
    ''' Fall delay in milliseconds for the current number of cleared lines, from CalculateInterval.
    ''' </summary>
    Private Interval As Integer
#End Region
    ''' <summary>
    ''' An unfinished game is saved only when at least one piece has landed; a game closed before
    ''' that is not kept.
    ''' </summary>
    Private Sub Main_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If (GameStatus = Status.Playing Or GameStatus = Status.Paused) AndAlso _
                 StillSquares.Count > 0 Then
            'Uloz rozohranu hru
            GameSave()
        End If
    End Sub
    ''' <summary>
    ''' The panel is created and added first because the GameStatus setter invalidates it. Graphics
    ''' and both storage objects must exist before GameLoad, which may start play straight away.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        pnlField = New MyPanel
        Controls.Add(pnlField)
        GameStatus = Status.Empty
        InitializeGraphics()
        GameConf = New Configuration("Tetrix", "savedGame.bin", Environment.SpecialFolder.ApplicationData, Configuration.ErrorMessages.Loading Or Configuration.ErrorMessages.Saving)
        BestScoreConf = New Configuration("Tetrix", "bestScore.bin", Environment.SpecialFolder.CommonApplicationData, Configuration.ErrorMessages.Loading Or Configuration.ErrorMessages.Saving Or Configuration.ErrorMessages.ChangingACL)
        GameLoad()
        Invalidate()
        pnlField.Invalidate()
    End Sub
    ''' <summary>
    ''' After saving, access to the file is granted to all users so that other accounts can update
    ''' the shared table.
    ''' </summary>
    Private Sub BestScoreSave()
        BestScoreConf.Save(BestScoreData)
        BestScoreConf.GrantAccessToAllUsers()
    End Sub
    ''' <summary>
    ''' Falls back to an empty table whenever Load yields Nothing, so callers can always index and
    ''' add to BestScoreData.
    ''' </summary>
    Private Sub BestScoreLoad()
        BestScoreData = BestScoreConf.Load
        If BestScoreData Is Nothing Then
            BestScoreData = New List(Of TabEntry)
        End If
    End Sub
    Private Sub GameSave()
        GameData = New ArrayList
        With GameData
            .Add(StillSquares)
            .Add(FallingSquares)
            .Add(PreviewSquares)
            .Add(ObjectPos)
            .Add(ObjectType)
            .Add(ObjectPhase)
            .Add(NextObjectType)
            .Add(FinishedLines)
            .Add(Interval)
        End With
        GameConf.Save(GameData)
    End Sub
    ''' <summary>
    ''' A saved game, if Load yields one and the player accepts, is restored field by field in the
    ''' order GameSave wrote it. Otherwise fresh lists are made and a new game starts. Either way,
    ''' the save file is then deleted, so a saved game can be resumed only once.
    ''' </summary>
    Private Sub GameLoad()
        GameData = GameConf.Load
        If Not GameData Is Nothing AndAlso _
           MsgBox("Chcete pokračovať v uloženej hre?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Pokračovať?") = MsgBoxResult.Yes Then
            'Nacitaj hru
            StillSquares = GameData.Item(0)
            FallingSquares = GameData.Item(1)
            PreviewSquares = GameData.Item(2)
            ObjectPos = CType(GameData.Item(3), Point)
            ObjectType = CByte(GameData.Item(4))
            ObjectPhase = CByte(GameData.Item(5))
            NextObjectType = CByte(GameData.Item(6))
            FinishedLines = CShort(GameData.Item(7))
            Interval = CInt(GameData.Item(8))
            GameData.Clear()
            GameData = Nothing
            GameStatus = Status.Playing
        Else
            'Nova hra
            StillSquares = New List(Of Square)
            FallingSquares = New List(Of Square)
            FallingSquares.Capacity = 4
            PreviewSquares = New List(Of Square)
            PreviewSquares.Capacity = 4
            For i As Integer = 0 To 3
                ' NewObject assigns the preview by index, so the list needs four placeholder
                ' entries before the first piece appears.
                PreviewSquares.Add(New Square(New Point(0, 0), 0))
            Next
            NewGame()
        End If
        GameConf.Delete()
    End Sub
#End Region
#Region " Logika hry "
    ''' <summary>
    ''' Relies on the lists already existing, which GameLoad ensures. Setting Playing before
    ''' NewObject starts the timer with the freshly computed interval.
    ''' </summary>
    Private Sub NewGame()
        StillSquares.Clear()
        FallingSquares.Clear()
        NextObjectType = CByte(rnd.Next(0, 7))
        FinishedLines = 0
        Interval = CalculateInterval(FinishedLines)
        GameStatus = Status.Playing
        NewObject()
        pnlField.Invalidate()
        Invalidate()
    End Sub
    ''' <summary>
    ''' Each tick tries to move the piece down one row. When it cannot, its cells join the landed
    ''' cells, full rows are cleared, and either a new piece appears or, if any landed cell reaches
    ''' row 0, the game ends.
    ''' </summary>
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer.Tick
        If Not MoveSquares(New Point(0, 1)) Then
            'Objekt nemoze padat
            For Each s As Square In FallingSquares
                StillSquares.Add(s)
            Next
            ' The falling list must be empty before NewObject, which adds the new piece's four
            ' cells to it.
            FallingSquares.Clear()
            'Skontroluj plny riadok 
            CheckLines()
            'Skontroluj hranicny resp. prekrocenie stropu
            If Not CheckCollisionWithCeiling(StillSquares) Then
                'Vlozime dalsi objekt
                NewObject()
            Else
                'Koniec hry
                GameOver()
            End If
        End If
        pnlField.Invalidate()
    End Sub
    ''' <summary>
    ''' Groups landed cells by row and clears each row that holds FldSize.Width cells. The rows are
    ''' scanned from the top down, and every clear moves all cells in the rows above down one. If
    ''' rows 18 and 19 are both full, the cells above row 18 first move down by one when row 18 is
    ''' cleared, then again when row 19 is, ending two rows lower. The groups are not rebuilt after
    ''' a clear, but they still point at the same Square objects, so later shifts act on their
    ''' updated positions.
    ''' </summary>
    Private Sub CheckLines()
        Dim Rows(FldSize.Height - 1) As List(Of Square)
        For Each s As Square In StillSquares
            If Rows(s.Position.Y) Is Nothing Then
                Rows(s.Position.Y) = New List(Of Square)
            End If
            Rows(s.Position.Y).Add(s)
        Next
        For i As Integer = 0 To Rows.GetUpperBound(0)
            If Not Rows(i) Is Nothing Then
                If Rows(i).Count = FldSize.Width Then
                    'Riadok je plny
                    'Score to score
                    FinishedLines += 1
                    Interval = CalculateInterval(FinishedLines)
                    ' The new speed applies at once, unless Down holds the fast drop; its release restores it.
                    If Not isKeyDown Then Timer.Interval = Interval
                    'Musis to riadok zmanzavit
                    For Each Sq As Square In Rows(i)
                        StillSquares.Remove(Sq)
                    Next
                    'A vsetky pater zniz o riadok
                    For j As Integer = 0 To i - 1
                        If Not Rows(j) Is Nothing Then
                            For Each Sq As Square In Rows(j)
                                Sq.Position += New Point(0, 1)
                            Next
                        End If
                    Next
                    pnlField.Invalidate()
                    Invalidate()
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Any landed cell in row 0 counts as reaching the ceiling.
    ''' </summary>
    Private Function CheckCollisionWithCeiling(ByVal sq As List(Of Square)) As Boolean
        For Each s As Square In sq
            If s.Position.Y = 0 Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Reaching the table requires fewer than ten entries, or more lines than the tenth entry. The
    ''' new entry is added, the list sorted by lines in descending order, and cut back to ten before
    ''' saving and showing.
    ''' </summary>
    Private Sub GameOver()
        GameStatus = Status.GameOver
        pnlField.Invalidate()
        Invalidate()
        'Uloz skore
        BestScoreLoad()
        'Nemusis nic patrat ak ich je menej ako 10
        If BestScoreData.Count < 10 OrElse _
           BestScoreData(9).Lines < FinishedLines Then
            'Mame sa do tabulky
            Dim name As String = InputBox("Dostali ste sa do tabuľky najlepších hráčov. Napíšte Vaše meno.", FinishedLines & " riadkov", Environment.UserName)
            ' An empty reply, which includes cancelling the input box, falls back to the login
            ' name.
            If name = "" Then
                name = Environment.UserName
            End If
            BestScoreData.Add(New TabEntry(name, FinishedLines, Now))
            BestScoreData.Sort()
            If BestScoreData.Count > 10 Then
                BestScoreData.RemoveAt(10)
            End If
            BestScoreSave()
            'Zobraz
            mnuBestScore.PerformClick()
        End If
    End Sub
    Private Function CalculateInterval(ByVal fl As Int16) As Integer
        Return CInt(30 + 520 * 0.99 ^ fl)
    End Function
    ''' <summary>
    ''' Tries the shifted positions of all four falling cells together and applies them only if none
    ''' collides, so a piece never ends up partly moved. ObjectPos moves with the piece so later
    ''' rotations stay aligned. It expects exactly four falling cells and returns True on success.
    ''' </summary>
    Private Function MoveSquares(ByVal vector As Point)
        'Objekt je zlozeny zo stvorcov, ktore je mozna prenasat
        'Vytvorime docasne pole stvorcov
        Dim tp(0 To 3) As Point
        For i As Integer = 0 To 3
            tp(i) = FallingSquares(i).Position + vector
        Next
        'A skontrolujeme vysledok
        If Not CheckCollision(tp) Then
            'Moze sa prenasat
            ObjectPos += vector
            For i As Integer = 0 To 3
                FallingSquares(i).Position = tp(i)
            Next
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The seven pieces (I, O, T, S, Z, J, L) in their four phases. Each phase is a 4 x 4 box, one
    ''' hex digit a row from the top, the highest bit the left column.
    ''' </summary>
    Private Shared ReadOnly Shapes(,) As Integer = { _
        {&HF000, &H4444, &HF000, &H4444}, _
        {&HCC00, &HCC00, &HCC00, &HCC00}, _
        {&HE400, &H2620, &H4E0, &H8C80}, _
        {&H6C00, &H4620, &H6C0, &H8C40}, _
        {&HC600, &H2640, &HC60, &H4C80}, _
        {&H8E00, &H6440, &HE20, &H44C0}, _
        {&H2E00, &H4460, &HE80, &HC440}}
    ''' <summary>
    ''' Walks the 16 bits from the highest down; bit i becomes column i Mod 4 and row i \ 4. For
    ''' example, the set bit &amp;H8000 &gt;&gt; 6 gives the cell at column 2, row 1. Every shape in
    ''' the table has four set bits, which the callers rely on when they index 0 to 3.
    ''' </summary>
    Private Function ShapeCells(ByVal type As Byte, ByVal phase As Byte) As Point()
        Dim cells As New List(Of Point)
        For i As Integer = 0 To 15
            If (Shapes(type, phase) And (&H8000 >> i)) <> 0 Then cells.Add(New Point(i Mod 4, i \ 4))
        Next
        Return cells.ToArray
    End Function
    ''' <summary>
    ''' Promotes the preview type to the active piece and draws a new next type. The piece appears
    ''' in phase 0 with its box at column (10 - 4) \ 2 = 3 of row 0. It is added without a collision
    ''' check; a blocked spawn is detected by the ceiling test on a later tick.
    ''' </summary>
    Private Sub NewObject()
        ObjectType = NextObjectType
        NextObjectType = CByte(rnd.Next(0, 7))
        ObjectPhase = 0
        ObjectPos = New Point((FldSize.Width - 4) \ 2, 0)
        RotateSquares(0, True)
        Dim preview() As Point = ShapeCells(NextObjectType, 0)
        For i As Integer = 0 To 3
            PreviewSquares(i) = New Square(preview(i), NextObjectType)
        Next
    End Sub
    ''' <summary>
    ''' With newObject set, the four cells are added to the empty falling list. Otherwise, the cells
    ''' of the requested phase replace the current ones only if they fit. There is no shifting to
    ''' make room, so a turn against a wall or a landed cell is simply refused.
    ''' </summary>
    Private Sub RotateSquares(ByVal phase As Byte, ByVal newObject As Boolean)
        Dim tp() As Point = ShapeCells(ObjectType, phase)
        For i As Integer = 0 To 3
            tp(i) += ObjectPos
        Next
        If newObject Then
            For Each p As Point In tp
                FallingSquares.Add(New Square(p, ObjectType))
            Next
        ElseIf Not CheckCollision(tp) Then
            For i As Integer = 0 To 3
                FallingSquares(i).Position = tp(i)
            Next
            ObjectPhase = phase
        End If
    End Sub
    ''' <summary>
    ''' A point collides when a landed cell already holds it or when it lies outside columns 0 to 9
    ''' or rows 0 to 19; a single bad point rejects the whole set.
    ''' </summary>
    Private Function CheckCollision(ByVal tp() As Point) As Boolean
        'Skontroluj ci sa nejedna o kolizny bod
        For Each point As Point In tp
            If Not StillSquares.Find( _
                Function(s As Square) s.Position = point) Is Nothing _
                OrElse point.Y > FldSize.Height - 1 OrElse _
                point.Y < 0 OrElse _
                point.X < 0 OrElse _
                point.X > FldSize.Width - 1 Then Return True
        Next
        Return False
    End Function

#End Region
#Region " Pomocne Triedy "
    Private Class MyPanel
        Inherits Panel
        Sub New()
            SetStyle(ControlStyles.UserPaint Or _
                     ControlStyles.AllPaintingInWmPaint Or _
                     ControlStyles.DoubleBuffer, True)
            UpdateStyles()
        End Sub
    End Class
    ''' <summary>
    ''' Entry of the best-score table; it is serializable so the list can be written to the score
    ''' file.
    ''' </summary>
    <Serializable()> _
    Public Class TabEntry
        Implements IComparable(Of TabEntry)
        Public Name As String
        Public Lines As Int16
        Public Time As Date
        Public Function CompareTo(ByVal other As TabEntry) As Integer Implements System.IComparable(Of TabEntry).CompareTo
            ' Sorts in descending order of lines: an entry with 5 lines compared to one with 8
            ' gives Sign(3) = 1, so it goes after the other.
            Return Math.Sign(other.Lines - Lines)
        End Function
        Sub New(ByVal nameVal As String, ByVal linesVal As Int16, ByVal timeVal As Date)
            Name = nameVal
            Lines = linesVal
            Time = timeVal
        End Sub
    End Class

    ''' <summary>
    ''' Serializable because the lists of cells are written to the saved-game file. Position is
    ''' changed in place when pieces move or rows drop.
    ''' </summary>
    <Serializable()> _
    Private Class Square
        'Stvorec ktory tvori cast hracieho objektu
        Public Type As Byte
        Public Position As Point
        Public Sub New(ByVal pos As Point, ByVal tp As Byte)
            Position = pos
            Type = tp
        End Sub
    End Class
#End Region

End Class
