''' <summary>
''' Draws the whole interface by hand and takes input from the mouse and from dropped files. Paint
''' draws three progress rings, the counters, a graph of folders per round, the newest log lines,
''' and a menu placed on the ItemRect grid. MouseDown hit-tests that same grid and flips the flags
''' MenuActive, SubMenuActive, OptionsActive and ExitActive, then calls Refresh so Paint redraws
''' from them. A drop outside a run hands the dropped paths and the WipeData setting to
''' BuildMainList. A press outside the menu stops a running job if it lands on the rings, and
''' otherwise drags the window when it is not maximized.
''' </summary>
Public Class FrmMain

    '* What each drop hands to BuildMainList, set in Options
    Private WipeData As Boolean = False

    ''' <summary>
    ''' Monospaced, so the padded labels of the counters line up; its Height is also the row spacing
    ''' of the log.
    ''' </summary>
    Private ReadOnly FixedFont As New Font(FontFamily.GenericMonospace, 10)

    ''' <summary>
    ''' The menu is a grid at the top left: column 0 holds MENU and its three items, column 1 the
    ''' part that the chosen item opens. Drawing and clicks both go by it.
    ''' </summary>
    Friend Shared Function ItemRect(ByVal Column As Integer, ByVal Row As Integer) As Rectangle
        ' Rows are 34 apart and columns 250 apart, so items have gaps of 4 and 10 pixels. For
        ' example, ItemRect(1, 2) is at (260, 78), 240 by 30.
        Return New Rectangle(10 + Column * 250, 10 + Row * 34, 240, 30)
    End Function

    ''' <summary>Returns the row of the item in Column under P, or -1.</summary>
    Private Function HitRow(ByVal Column As Integer, ByVal P As Point) As Integer
        ' Only rows 0 to 5 are tested, so an item drawn in a later row would never respond to a
        ' press.
        For Row = 0 To 5
            If ItemRect(Column, Row).Contains(P) Then Return Row
        Next
        ' MouseDown treats -1 as "no item", because every branch there needs a row above 0.
        Return -1
    End Function

    ''' <summary>The square of the outer ring, in the middle between the counters and the log.</summary>
    Private Function RingRect() As Rectangle
        ' The width left between the 340 pixels on the left, used by the counters, and the 420 on
        ' the right, where the log starts.
        Dim MidWidth As Integer = ClientSize.Width - 760
        ' The radius is the smaller of half the middle width and a third of the height, less 10,
        ' but never under 50. A 1360 by 900 client gives MidWidth 600 and R = min(300, 300) - 10 =
        ' 290.
        Dim R As Integer = Math.Max(Math.Min(MidWidth \ 2, ClientSize.Height \ 3) - 10, 50)
        ' Centred in the middle band and set 40 pixels above the vertical centre. With the numbers
        ' above, this gives a 580-pixel square at (350, 120).
        Return New Rectangle(340 + MidWidth \ 2 - R, ClientSize.Height \ 2 - 40 - R, 2 * R, 2 * R)
    End Function

    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ResetDataPoint()
        ' Applies the Maximized setting at start as well as when it is toggled in Options.
        If Maximized Then WindowState = FormWindowState.Maximized
    End Sub

    Private Sub FrmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        PlaySound(Sounds.Snd_Show)
    End Sub

    Private Sub FrmMain_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter
        ' Only file drops get the Copy effect; any other data keeps the default effect, so the
        ' drop is refused.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub FrmMain_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
        ' Drops can still arrive while a run pumps messages, so this keeps a second run from
        ' nesting inside the first.
        If _Running Then Exit Sub
        ' Only the first dropped path becomes the source folder, but BuildMainList receives them
        ' all.
        Dim Fld() As String = e.Data.GetData(DataFormats.FileDrop)
        _SourceFolder = Fld(0)
        BuildMainList(Fld, WipeData)
        '* Closed by Exit during the run: the quit was taken by the run's DoEvents, so end here
        If IsDisposed Then End
    End Sub

    Private Sub FrmMain_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim G As Graphics = e.Graphics
        Dim W As Integer = ClientSize.Width, H As Integer = ClientSize.Height
        G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        '* The three rings, each sweeping its angle from the top
        Dim Ring As Rectangle = RingRect()
        ' These are sweep angles in degrees for DrawArc, so 360 draws a full ring.
        Dim Values() As Single = {ProgressValueMain, ProgressValueSub, ProgressValueCopy}
        Dim Colors() As Color = {Color.DeepSkyBlue, Color.MediumSpringGreen, Color.Orange}
        For Count = 0 To 2
            ' Each inner ring is 24 pixels smaller on every side, and with 18-pixel pens this
            ' leaves a 6-pixel gap between rings.
            Dim R As Rectangle = Rectangle.Inflate(Ring, -24 * Count, -24 * Count)
            Using Back As New Pen(Color.FromArgb(45, 48, 60), 18), Front As New Pen(Colors(Count), 18)
                G.DrawEllipse(Back, R)
                ' The arc starts at -90 degrees, which is the top, and a positive value sweeps
                ' clockwise; a zero value draws only the background ring.
                If Values(Count) > 0 Then G.DrawArc(Front, R, -90, Values(Count))
            End Using
        Next
        ' The font size shrinks as the count gets more digits: one digit gives 200, six give 60,
        ' and seven give 45.
        Using CountFont As New Font("Arial", TextSize(_FileCount.ToString))
            DrawOutlinedText(_FileCount.ToString, Ring, CountFont, Color.DeepSkyBlue, G)
        End Using

        '* What is being read, under the rings
        FitTextInRectangle(G, CurrentFilename, New Rectangle(340, Ring.Bottom + 15, W - 760, 40), "Arial", 20)
        ' The folder line is drawn only once a path has been read.
        If _Path <> "" Then FitTextInRectangle(G, GetParentFolder(_Path) & " > " & CurrentFolder, New Rectangle(340, Ring.Bottom + 60, W - 760, 24), "Arial", 11)

        '* The counters
        Dim Counters() As String = {
            "Folders : " & _FolderCount,
            "Files   : " & _FileCount & " (" & CurrentFileCount & " in this folder)",
            "Errors  : " & _ErrorCount,
            "Space   : " & Sizes(CurrentSpace),
            "Time    : " & _StopWatch.Elapsed.ToString("hh\:mm\:ss"),
            "Mode    : " & ActivityMode.ToString,
            "Copy to : " & CopyPath}
        For Count = 0 To Counters.Count - 1
            ' Seven rows 24 pixels apart, starting 110 above the middle, so the block spans 168
            ' pixels.
            G.DrawString(Counters(Count), FixedFont, Brushes.White, New RectangleF(20, H \ 2 - 110 + Count * 24, 320, 22))
        Next

        '* The graph of the folders of each round, scaled to the largest
        Dim Graph As New Rectangle(20, H - 180, 300, 160)
        G.DrawRectangle(Pens.DimGray, Graph)
        ' DrawLines needs at least two points.
        If dataPoints.Count > 1 Then
            ' MaxFolderCount only ever grows, so the vertical scale never shrinks back after a
            ' large round.
            MaxFolderCount = Math.Max(MaxFolderCount, CInt(dataPoints.Max(Function(P) P.Y)))
            ' X maps 5 to the left edge and 90 to the right edge, and Y maps MaxFolderCount to the
            ' top. For a point (47.5, Max/2), x = 20 + 42.5 * 300 / 85 = 170, halfway up. The
            ' check above avoids dividing by zero.
            If MaxFolderCount > 0 Then G.DrawLines(Pens.DeepSkyBlue, dataPoints.Select(Function(P) New PointF(Graph.Left + (P.X - 5) * Graph.Width / 85, Graph.Bottom - P.Y * Graph.Height / MaxFolderCount)).ToArray)
        End If

        '* The last lines of the log that fit
        Dim First As Integer = Math.Max(0, Log.Count - (H - 40) \ FixedFont.Height)
        For Count = First To Log.Count - 1
            G.DrawString(Log(Count), FixedFont, Brushes.Silver, W - 420, 20 + (Count - First) * FixedFont.Height)
        Next

        '* The menu, over the rest
        DrawItem(G, 0, 0, "MENU", MenuActive)
        If MenuActive Then
            DrawItem(G, 0, 1, "Mode", SubMenuActive)
            DrawItem(G, 0, 2, "Options", OptionsActive)
            DrawItem(G, 0, 3, "Exit", ExitActive)
        End If
        If SubMenuActive Then
            For Each Mode As ActivityModeOptions In [Enum].GetValues(GetType(ActivityModeOptions))
                ' A mode sits in row (its value + 1), which MouseDown undoes with SubRow - 1.
                DrawItem(G, 1, Mode + 1, Mode.ToString, Mode = ActivityMode)
            Next
        ElseIf OptionsActive Then
            DrawItem(G, 1, 1, "Sounds: " & If(EmitAlerts, "On", "Off"), EmitAlerts)
            DrawItem(G, 1, 2, "Wipe before delete: " & If(WipeData, "On", "Off"), WipeData)
            DrawItem(G, 1, 3, "Copy to: " & CopyPath, False)
            DrawItem(G, 1, 4, "Maximized: " & If(Maximized, "On", "Off"), Maximized)
        ElseIf ExitActive Then
            ' Row 1 is only a title; MouseDown acts on Yes in row 2 and No in row 3.
            DrawItem(G, 1, 1, "Exit LanteTo?", True)
            DrawItem(G, 1, 2, "Yes", False)
            DrawItem(G, 1, 3, "No", False)
        End If
    End Sub

    Private Sub DrawItem(ByVal G As Graphics, ByVal Column As Integer, ByVal Row As Integer, ByVal Text As String, ByVal Marked As Boolean)
        ' Unmarked items share the dark grey of the ring backgrounds.
        Using Back As New SolidBrush(If(Marked, Color.FromArgb(0, 110, 170), Color.FromArgb(45, 48, 60)))
            G.FillRectangle(Back, ItemRect(Column, Row))
        End Using
        FitTextInRectangle(G, Text, ItemRect(Column, Row), "Arial", 11)
    End Sub

    Private Sub FrmMain_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        If e.Button <> MouseButtons.Left Then Exit Sub
        ' The two columns do not overlap, so at most one of Row and SubRow is not -1.
        Dim Row As Integer = HitRow(0, e.Location)
        Dim SubRow As Integer = HitRow(1, e.Location)

        ' Pressing MENU toggles the menu and always closes whichever part was open.
        If Row = 0 Then
            MenuActive = Not MenuActive
            SubMenuActive = False : OptionsActive = False : ExitActive = False
        ElseIf MenuActive And Row > 0 And Row < 4 Then
            ' Exactly one part is open at a time.
            SubMenuActive = (Row = 1) : OptionsActive = (Row = 2) : ExitActive = (Row = 3)
            If ExitActive Then PlaySound(Sounds.Snd_Message)
        ElseIf SubMenuActive And SubRow > 0 Then
            ChooseMode(CType(SubRow - 1, ActivityModeOptions))
        ElseIf OptionsActive And SubRow > 0 And SubRow < 5 Then
            ChooseOption(SubRow)
        ElseIf ExitActive And SubRow = 2 Then
            ' Both assignments belong to the single-line If, so they happen only during a run.
            If _Running Then _StopOp = True : _Running = False
            Close()
            ' Skips the Refresh, because the form is being closed.
            Exit Sub
        ElseIf ExitActive And SubRow = 3 Then
            ExitActive = False
        ElseIf _Running And RingRect().Contains(e.Location) Then
            _StopOp = True
            PlaySound(Sounds.Snd_Cancel)
        ElseIf Not Maximized Then
            '* Move the window as if its title bar were pressed
            Try
                ' The press has captured the mouse to the form; releasing it lets the window take
                ' the faked caption press and start a move.
                ReleaseCapture()
                SendMessage(Handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0)
            Catch ex As EntryPointNotFoundException
                '* Not on Windows: the window stays where it is
            End Try
        End If
        '* Closed by Exit while the browsers' caches were cleaned, as after a drop
        If IsDisposed Then End
        ' Repaints at once so the changed menu flags show.
        Refresh()
    End Sub

    Private Sub ChooseMode(ByVal Mode As ActivityModeOptions)
        ' Modes cannot change while a run is under way.
        If _Running Then Exit Sub
        If Mode = ActivityModeOptions.CLEANTEMP Then
            '* Nothing to drop: the browsers' caches are cleaned at once
            _FileCount = 0 : _FolderCount = 0 : _ErrorCount = 0 : CurrentSpace = 0
            ' Marks a run for the duration, so drops and mode choices made during the clean are
            ' refused.
            _Running = True
            DeleteBrowserTempFiles()
            _Running = False
            ' Clears any stop requested by a press on the rings during the clean.
            _StopOp = False
            AddLog($"Temporary files deleted: {_FileCount}, space freed: {Sizes(CurrentSpace)}")
            PlaySound(Sounds.Snd_Complete)
        Else
            ActivityMode = Mode
        End If
        ' After a clean, ActivityMode is unchanged, so the prompt names the mode that was kept.
        CurrentFilename = "Drag a folder to " & ActivityMode.ToString.ToLower
    End Sub

    Private Sub ChooseOption(ByVal Row As Integer)
        ' The cases match the rows drawn in the Options part, rows 1 to 4.
        Select Case Row
            Case 1 : EmitAlerts = Not EmitAlerts
            Case 2 : WipeData = Not WipeData
            Case 3
                Using Dialog As New FolderBrowserDialog With {.SelectedPath = CopyPath}
                    ' Cancelling the dialog keeps the old CopyPath.
                    If Dialog.ShowDialog(Me) = DialogResult.OK Then CopyPath = Dialog.SelectedPath
                End Using
            Case 4
                Maximized = Not Maximized
                WindowState = If(Maximized, FormWindowState.Maximized, FormWindowState.Normal)
        End Select
        ' Plays even when the folder dialog was cancelled.
        PlaySound(Sounds.Snd_OK)
    End Sub

End Class
