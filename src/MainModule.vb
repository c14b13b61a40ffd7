' Copies, deletes, measures or reports on dropped folders, and keeps the shared state and drawing
' helpers the window shows them with. BuildMainList walks the folders one depth level per pass:
' Folders holds the current level, subfolders found collect in SubFolders, and these become the
' next Folders until a pass finds none. As it goes it writes CurrentFilename, three progress
' angles, graph points and Log lines, and refreshes FrmMain so the form can show them. Its loops
' poll _StopOp and _Running to end early. DeleteFilesInDirectory and DeleteBrowserTempFiles reuse
' the same counters, log and stop flag to empty cache folders.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Module MainModule

    ''' <summary>
    ''' When sent through SendMessage after ReleaseCapture, this message with HT_CAPTION makes
    ''' Windows treat a mouse press as a press on the title bar, which starts a window drag.
    ''' </summary>
    Public Const WM_NCLBUTTONDOWN As Integer = 161
    Public Const HT_CAPTION As Integer = 2

    ''' <summary>
    ''' SetLastError lets Marshal.GetLastWin32Error read the failure code after a call.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="SendMessage", SetLastError:=True)>
    Public Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="ReleaseCapture")>
    Public Function ReleaseCapture() As Boolean
    End Function

    '* Application Screen
    Public ProgressValueMain As Single = 0
    ''' <summary>
    ''' All three ring values are in degrees. SetProgress2 and SetProgress3 derive the sub and copy
    ''' angles from the ring above, so each is a share of that ring rather than its own percentage.
    ''' </summary>
    Public ProgressValueSub As Single = 0
    Public ProgressValueCopy As Single = 0
    Public Maximized As Boolean = True

    '* Menu
    Public MenuActive As Boolean = False
    Public SubMenuActive As Boolean = False
    Public OptionsActive As Boolean = False
    Public ExitActive As Boolean = False

    '* Actions
    Public CurrentFilename As String = "Drop a folder to copy"
    Public CurrentFolder As String = ""
    ''' <summary>
    ''' Destination root for COPY; BuildNewFolderPath rebuilds the source tree below it.
    ''' </summary>
    Public CopyPath As String = Application.StartupPath
    ''' <summary>
    ''' Running total in megabytes, the unit Sizes expects; BuildMainList sets it to 0 at the start
    ''' and again at the end of a run.
    ''' </summary>
    Public CurrentSpace As Single = 0
    Public CurrentFileCount As Integer = 0
    ''' <summary>
    ''' True only while BuildMainList runs; its loops leave the whole walk with Exit Do when this
    ''' turns False.
    ''' </summary>
    Public _Running As Boolean
    Private _NextStep As Boolean

    '* Tasks
    Public Folders As New ArrayList
    ''' <summary>
    ''' Subfolders found during the current pass, which become the next pass's Folders.
    ''' </summary>
    Public SubFolders As New ArrayList
    ''' <summary>
    ''' In DELETE mode this collects every subfolder in discovery order, so later entries are
    ''' deeper; after the file pass it is emptied in reverse.
    ''' </summary>
    Public FoldersToDelete As New ArrayList
    Public MaxFolderCount As Integer = 0

    '* Graphic
    Public dataPoints As New List(Of PointF)
    ''' <summary>
    ''' Rebuilds the 18-point graph series with X at 5, 10 … 90 and every Y at 0; a Y of 0 marks a
    ''' slot that AddDataPoint may fill.
    ''' </summary>
    Sub ResetDataPoint()
        dataPoints.Clear()
        For Count = 0 To 17
            dataPoints.Add(New PointF(5 * (Count + 1), 0))
        Next
    End Sub

    ''' <summary>
    ''' Returns True only when the file existed, was read-only and the flag was cleared; a missing
    ''' file, a writable file and any exception all give False, so callers can't tell these cases
    ''' apart.
    ''' </summary>
    Public Function RemoveReadOnlyAttribute(filePath As String) As Boolean
        Try
            ' Create a FileInfo object
            Dim fileInfo As New FileInfo(filePath)

            ' Check if the file exists and is read-only
            If fileInfo.Exists AndAlso fileInfo.IsReadOnly Then
                ' Remove the read-only attribute
                fileInfo.IsReadOnly = False
                Return True ' Success
            Else
                Return False ' File does not exist or is not read-only
            End If
        Catch ex As Exception
            ' Handle any errors (e.g., permission issues)
            Return False ' Error
        End Try
    End Function
    ''' <summary>
    ''' Fills the first slot whose Y is still 0; when all 18 hold values it shifts every point left
    ''' by 5 and appends the new value at X 90. Example: after a reset, AddDataPoint(12) sets the
    ''' point at X 5 to 12; with the series full, the old points at 10..90 move to 5..85, the old
    ''' first point drops out, and (90, Value) is added.
    ''' </summary>
    Private Sub AddDataPoint(ByVal Value As Integer)
        Dim NullIndex As Integer = -1
        For Count = 0 To 17
            ' A stored value of 0 looks the same as an empty slot, so the next call writes over
            ' it.
            If dataPoints(Count).Y = 0 Then
                NullIndex = Count
                Exit For
            End If
        Next
        Dim nPoints As New List(Of PointF)
        If Not NullIndex = -1 Then
            For Count = 0 To 17
                If Count = NullIndex Then
                    nPoints.Add(New PointF(dataPoints(Count).X, Value))
                Else
                    nPoints.Add(dataPoints(Count))
                End If
            Next
        Else
            ' Starting at index 1 drops the oldest point.
            For Count = 1 To 17
                nPoints.Add(New PointF(dataPoints(Count).X - 5, dataPoints(Count).Y))
            Next
            nPoints.Add(New PointF(90, Value))
        End If
        dataPoints = nPoints
    End Sub
    '* Report
    Public _StopWatch As New Stopwatch

    ''' <summary>
    ''' COPY keeps this root's own folder name as the first level under CopyPath; BuildNewFolderPath
    ''' uses its segment count to decide where the copied part of each path starts.
    ''' </summary>
    Public _SourceFolder As String = ""
    ''' <summary>
    ''' Polled in the loops of BuildMainList and DeleteFilesInDirectory; BuildMainList sets it back
    ''' to False when it finishes.
    ''' </summary>
    Public _StopOp As Boolean = False


    ''' <summary>
    ''' Holds the entry being worked on: first the folder or dropped file, then each file inside
    ''' that folder.
    ''' </summary>
    Public _Path As String = ""

    ''' <summary>
    ''' These totals appear in the report box. _ErrorCount is kept apart from the local ErrorCount
    ''' in BuildMainList, which picks the final sound and message.
    ''' </summary>
    Public _FileCount As Integer = 0
    Public _FolderCount As Integer = 0
    Public _ErrorCount As Integer = 0

    ''' <summary>
    ''' Plain strings appended by AddLog; cleared at the start of each BuildMainList run, which ends
    ''' by appending a framed summary.
    ''' </summary>
    Public Log As New ArrayList

    ''' <summary>
    ''' Returns the name of the folder two levels above the file. Example: "C:\a\b\c.txt" gives
    ''' directory "C:\a\b", its parent "C:\a", and the result "a".
    ''' </summary>
    Public Function GetParentFolder(ByVal filePath As String) As String
        If filePath Is Nothing Then Return ""
        If filePath.Length = 0 Then Return ""

        ' Get the directory name of the file
        Dim fileDirectory As String = Path.GetDirectoryName(filePath)

        ' GetDirectoryName returns Nothing for a root such as "C:\", so a file directly in a drive
        ' root gives String.Empty.
        If fileDirectory IsNot Nothing Then
            ' Get the directory name of the parent folder
            Dim parentDirectory As String = Path.GetDirectoryName(fileDirectory)

            ' Return the name of the parent folder
            If parentDirectory IsNot Nothing Then Return Path.GetFileName(parentDirectory)
        End If

        Return String.Empty

    End Function
    ''' <summary>
    ''' Draws Text centered on Rect as a semi-transparent white fill outlined in ContourColor. The path
    ''' is built around the origin with centered alignment, then the transform moves the origin to
    ''' the rectangle's center. ResetTransform afterwards keeps later drawing on this Graphics
    ''' unshifted.
    ''' </summary>
    Public Sub DrawOutlinedText(ByVal Text As String, ByVal Rect As Rectangle, ByVal TextFont As Font, ByVal ContourColor As Color, ByVal G As Graphics, Optional ByVal ContourWidth As Integer = 2)
        Dim stringFormat As New StringFormat()
        stringFormat.Alignment = StringAlignment.Center
        stringFormat.LineAlignment = StringAlignment.Center

        With G
            ' These anti-alias settings stay on G after the method returns.
            .TextRenderingHint = TextRenderingHint.AntiAlias
            .SmoothingMode = SmoothingMode.AntiAlias

            Dim TextPath As New GraphicsPath

            TextPath.AddString(Text, TextFont.FontFamily, TextFont.Style, TextFont.Size, _
                New Point(0, 0) _
                , stringFormat)

            ' Example: a Rect at (10, 20) sized 200 by 100 moves the origin to (110, 70).
            .TranslateTransform((Rect.Width / 2) + Rect.Left, (Rect.Top + (Rect.Height / 2)))
            Using FillBrush As New SolidBrush(Color.FromArgb(30, 255, 255, 255)), ContourPen As New Pen(ContourColor, ContourWidth)
                .FillPath(FillBrush, TextPath)
                .DrawPath(ContourPen, TextPath)
            End Using
            .ResetTransform()
            TextPath.Dispose()
            stringFormat.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Takes megabytes, the unit of CurrentSpace, and divides by 1024 once or twice. Example: 1536
    ''' gives "1.5 GB" and 3145728 gives "3 TB". Exactly 1024 stays "1024 MB" because the test is
    ''' strictly greater. The decimal separator follows the current culture.
    ''' </summary>
    Function Sizes(ByVal Size As Single) As String
        If Size > 1024 Then
            If (Size / 1024) > 1024 Then
                Return Math.Round((Size / 1024) / 1024, 2).ToString & " TB"
            End If
            Return Math.Round(Size / 1024, 2).ToString & " GB"
        End If

        Return Math.Round(Size, 2).ToString & " MB"
    End Function


    ''' <summary>
    ''' Overwrites the file's current bytes in place with cryptographic random data but does not
    ''' delete it; callers delete it afterwards. FileShare.None makes the open throw if another
    ''' handle is open, and that exception reaches the caller.
    ''' </summary>
    Private Sub WipeFile(filePath As String)
        If Not File.Exists(filePath) Then
            Exit Sub
        End If

        ' The length is read before opening. FileMode.Open does not truncate, so writing from
        ' position 0 covers exactly the old contents.
        Dim fileLength As Long = New FileInfo(filePath).Length

        Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Write, FileShare.None), rng As New RNGCryptoServiceProvider()
            Dim buffer As Byte() = New Byte(4095) {}
            Dim remainingBytes As Long = fileLength

            While remainingBytes > 0
                rng.GetBytes(buffer)
                ' Each round fills the whole 4096-byte buffer and writes only the part still
                ' needed. Example: a 10000-byte file is written as 4096, 4096 and 1808 bytes.
                Dim bytesToWrite As Integer = If(remainingBytes >= buffer.Length, buffer.Length, CInt(remainingBytes))
                stream.Write(buffer, 0, bytesToWrite)
                remainingBytes -= bytesToWrite
                SetProgress3(fileLength + 1, fileLength - remainingBytes)
            End While
        End Using
    End Sub

    Public Sub AddLog(ByVal Line As String)
        Log.Add(Line)
    End Sub
    ''' <summary>
    ''' Maps string length to a size: 1 character gives 200, falling to 60 at 6 characters; an empty
    ''' string or 7 or more characters gives 45.
    ''' </summary>
    Public Function TextSize(ByVal Text As String) As Integer
        With Text
            Select Case .Length
                Case 1
                    TextSize = 200
                Case 2
                    TextSize = 150
                Case 3
                    TextSize = 100
                Case 4
                    TextSize = 80
                Case 5
                    TextSize = 70
                Case 6
                    TextSize = 60
                Case Else
                    TextSize = 45
            End Select
        End With
    End Function

    ''' <summary>
    ''' When False, PlaySound returns at once; BuildMainList also checks it before each call.
    ''' </summary>
    Public EmitAlerts As Boolean = True
    Enum Sounds
        Snd_Cancel
        Snd_Complete
        Snd_Error
        Snd_Message
        Snd_OK
        Snd_Show
        Snd_Complete_OK
        Snd_Step_Complete
    End Enum
    ''' <summary>
    ''' AudioPlayMode.Background returns without waiting for the sound to finish.
    ''' </summary>
    Public Sub PlaySound(ByVal Sound As Sounds)
        If EmitAlerts = False Then Exit Sub
        Select Case Sound
            Case Sounds.Snd_Cancel : My.Computer.Audio.Play(My.Resources.snd_cancel, AudioPlayMode.Background)
            Case Sounds.Snd_Complete : My.Computer.Audio.Play(My.Resources.snd_complete, AudioPlayMode.Background)
            Case Sounds.Snd_Complete_OK : My.Computer.Audio.Play(My.Resources.snd_complete_ok, AudioPlayMode.Background)
            Case Sounds.Snd_Error : My.Computer.Audio.Play(My.Resources.snd_error, AudioPlayMode.Background)
            Case Sounds.Snd_Message : My.Computer.Audio.Play(My.Resources.snd_message, AudioPlayMode.Background)
            Case Sounds.Snd_OK : My.Computer.Audio.Play(My.Resources.snd_ok, AudioPlayMode.Background)
            Case Sounds.Snd_Show : My.Computer.Audio.Play(My.Resources.snd_show, AudioPlayMode.Background)
            Case Sounds.Snd_Step_Complete : My.Computer.Audio.Play(My.Resources.snd_StepComplete, AudioPlayMode.Background)
        End Select
    End Sub

    ''' <summary>
    ''' Tries sizes from maxFontSize down by 1 and draws with the first size that fits both width
    ''' and height, or with size 1 if none fits. Example: a limit of 40 with text that first fits at
    ''' 30 measures 11 fonts. Each rejected Font is disposed before the next one is made.
    ''' </summary>
    Public Sub FitTextInRectangle(ByVal g As Graphics, ByVal text As String, ByVal rect As Rectangle, ByVal fontName As String, ByVal maxFontSize As Integer)
        ' Start with the maximum font size
        Dim fontSize As Integer = maxFontSize

        ' Create a font object with the current font size
        Dim font As New Font(fontName, fontSize)

        ' Measure the size of the text
        Dim size As SizeF = g.MeasureString(text, font)

        ' Decrease font size until text fits in the rectangle
        While (size.Width > rect.Width Or size.Height > rect.Height) And fontSize > 1
            fontSize -= 1
            font.Dispose()
            font = New Font(fontName, fontSize)
            size = g.MeasureString(text, font)
        End While

        ' Draw the text in the rectangle
        Using sf As New StringFormat()
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            ' The rectangle overload with a centered StringFormat centers the text in rect in both
            ' directions, drawn in white.
            g.DrawString(text, font, Brushes.White, rect, sf)
        End Using
        font.Dispose()
    End Sub

    ''' <summary>
    ''' Drops the part after the last path separator and keeps the trailing separator, so "C:\a\b\c.txt"
    ''' gives "C:\a\b\". A string with no separator gives an empty string.
    ''' </summary>
    Public Function ExtractPath(FilePath As String) As String
        Dim s As String() = FilePath.Split(IO.Path.DirectorySeparatorChar)
        Dim Path As String = String.Empty
        ' The last element is skipped. For example, "C:\a\" splits into "C:", "a" and "", so the
        ' same string comes back.
        For Count = 0 To UBound(s) - 1
            Path &= s(Count) & IO.Path.DirectorySeparatorChar
        Next
        Return Path
    End Function

    ' Define an enum to represent the activity mode
    Public Enum ActivityModeOptions
        ''' <summary>
        ''' BuildMainList acts on COPY, DELETE and REPORT; for CALCULATE and CLEANTEMP it only walks
        ''' the folders, logs and adds up sizes.
        ''' </summary>
        COPY
        DELETE
        CALCULATE
        REPORT
        CLEANTEMP
    End Enum
    Public ActivityMode As ActivityModeOptions = ActivityModeOptions.COPY

    ''' <summary>
    ''' Runs one whole operation over the paths in Fld in the current ActivityMode: the
    ''' level-by-level walk, the per-file action, removal of emptied folders in DELETE mode, and
    ''' then a framed summary appended to Log. WipeData makes DELETE overwrite files with listed
    ''' extensions before removing them. At the end it resets the shared counters, progress angles
    ''' and graph. _Running stays True for the whole call.
    ''' </summary>
    Public Sub BuildMainList(ByVal Fld() As String, Optional ByVal WipeData As Boolean = False)
        ' The report goes to the desktop, named after the last segment of the first dropped path
        ' plus the local time. The colons are removed because ':' is not allowed in Windows file
        ' names.
        Dim ReportFile As String = My.Computer.FileSystem.SpecialDirectories.Desktop & IO.Path.DirectorySeparatorChar & Fld(0).Split(IO.Path.DirectorySeparatorChar).Last & Now.ToLongTimeString.Replace(":", "") & ".html"

        Dim FolderCount As Integer = 0
        Dim SubFolderCount As Integer = 0

        ResetDataPoint()
        Dim NewPath As String = String.Empty '* This is the path used for creating copies of folders
        Dim ErrorCount As Integer = 0

        Dim read As Integer
        Dim length As Long
        ' A VB array bound is the upper index, so this array holds 1048577 bytes; each read asks
        ' for 1048576 (1 MiB).
        Dim buffer(1048576) As Byte

        _Running = True
        _NextStep = False

        '* Start the timer and clear the log
        _StopWatch.Start()
        ' The log is emptied for each run; the stopwatch started just above is reset only at the
        ' end of the run.
        Log.Clear()

        '* Write the first line
        If ActivityMode = ActivityModeOptions.COPY Then
            AddLog("Copy process started!")
        ElseIf ActivityMode = ActivityModeOptions.DELETE Then
            AddLog("Delete process started!")
        Else
            ' Every mode other than COPY and DELETE, REPORT included, logs this line.
            AddLog("Calculate process started!")
        End If
        FrmMain.Refresh()
        ' Refresh repaints now; DoEvents then pumps queued window messages so the form keeps
        ' responding, and its handlers can run, while the long loop below is still in progress.
        Application.DoEvents()

        If Fld.Count > 0 Then '! Controllo che qualche cartella sia stata inserita
            Folders.Clear()     '* Cancello i dati precedenti
            SubFolders.Clear()
            For Fc = 0 To Fld.Count - 1 '& Scorro le cartelle
                Folders.Add(Fld(Fc))    '& e le inserisco in Folders
            Next
            _FileCount = 0
            _FolderCount = 0
            _ErrorCount = 0
            CurrentSpace = 0
            If ActivityMode = ActivityModeOptions.REPORT Then
                ' The header is written without append, which replaces any file of the same name.
                ' Later rows reopen the file in append mode, once per row.
                Using sw As New StreamWriter(ReportFile)
                    With sw
                        .Write("<html>" & vbCrLf &
"    <head>" & vbCrLf &
"        <link href=""https://cdn.jsdelivr.net/npm/bootstrap@5.3.1/dist/css/bootstrap.min.css"" rel=""stylesheet"" integrity=""sha384-4bw+/aepP/YC94hEpVNVgiZdgIC5+VKNBQNGCHeKRQN+PtmoHDEXuppvnDJzQIu9"" crossorigin=""anonymous"">" & vbCrLf &
"        <script src=""https://cdn.jsdelivr.net/npm/bootstrap@5.3.1/dist/js/bootstrap.bundle.min.js"" integrity=""sha384-HwwvtgBNo3bZJJLYd8oVXjrBZt8cqVSpeBNS5n7C8IVInixGAoxmnlMuBnhbgrkm"" crossorigin=""anonymous""></script>  " & vbCrLf &
"    </head>" & vbCrLf &
"    <body>" & vbCrLf &
"        <table class=""table table-striped table-borderless table-sm"">" & vbCrLf &
"            <thead>" & vbCrLf &
"                <tr><th style=""width:70%"">Filename</th><th style=""width:15%"">Type</th><th style=""width:15%"">Size</th></tr>" & vbCrLf &
"            </thead>" & vbCrLf &
"            <tbody>")
                        .Close()
                    End With

                End Using
            End If

            ' Each pass handles one depth level. Subfolders found go into SubFolders, which is
            ' moved into Folders at the end of the pass. The loop ends when a pass finds no
            ' subfolders and Folders is left empty.
            Do While Folders.Count > 0
                '*PossibleBeep
                If EmitAlerts Then PlaySound(Sounds.Snd_Step_Complete)


                '! Copia tutti i folder specificati
                For Fc = 0 To Folders.Count - 1

                    ' A stop ends this For at once. The promotion step below then adds at most one
                    ' folder, and the next pass exits immediately with nothing left to promote, so
                    ' the Do loop drains within a pass or two.
                    If _StopOp = True Then Exit For
                    CurrentFilename = $"Preparing {Folders(Fc).ToString.Split(IO.Path.DirectorySeparatorChar).Last}..." '* Update Current Filename
                    FrmMain.Refresh()
                    Application.DoEvents()

                    ' FolderCount counts folders done in this pass. With 4 entries at this level,
                    ' the first gives 1 of 4, a main angle of 90°.
                    SetProgress1(Folders.Count, FolderCount + 1)
                    SetProgress3(0, 0)


                    Dim FN As String = Folders(Fc).ToString
                    _Path = FN

                    ' A dropped file can only appear in the first pass, since later passes hold
                    ' folders found by GetDirectories. It is deleted in DELETE mode and only
                    ' logged as ignored in every other mode.
                    If File.Exists(FN) Then
                        Select Case ActivityMode
                            Case ActivityModeOptions.DELETE
                                Try
                                    If WipeData Then
                                        ' Only files whose text after the last dot is one of these
                                        ' extensions are overwritten first; any other file is just
                                        ' deleted.
                                        Select Case _Path.Split(".").Last.ToLower
                                            Case "exe", "doc", "xls", "docx", "xlsx", "txt", "html", "php", "css", "xml", "sql", "vb", "js"
                                                CurrentFilename = "Wiping... " & FN.Split(IO.Path.DirectorySeparatorChar).Last
                                                ' If the wipe throws, the outer Catch logs the file
                                                ' and raises ErrorCount, and the Kill below is
                                                ' skipped.
                                                WipeFile(FN)
                                        End Select

                                    End If

                                    Try
                                        ' Kill is tried first. On failure, a read-only file is
                                        ' only logged, and any other file is retried through
                                        ' FileSystem.DeleteFile, which deletes permanently and
                                        ' shows only error dialogs.
                                        Kill(FN)
                                    Catch ex As Exception
                                        Dim Fi As New FileInfo(FN)
                                        ' This path raises _ErrorCount for the report box but not
                                        ' ErrorCount, so the final sound and message don't count
                                        ' it.
                                        _ErrorCount += 1
                                        If Fi.IsReadOnly Then
                                            AddLog("File is readonly")
                                        Else
                                            Try
                                                My.Computer.FileSystem.DeleteFile(FN, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                                            Catch exc As Exception
                                                AddLog($"Error deleting file: {FN}")
                                                FrmMain.Refresh()
                                                Application.DoEvents()
                                            End Try

                                        End If
                                    End Try

                                Catch ex As Exception
                                    AddLog("Error deleting file " & FN.Split(IO.Path.DirectorySeparatorChar).Last)
                                    FrmMain.Refresh()
                                    Application.DoEvents()
                                    ErrorCount += 1
                                End Try
                            Case Else
                                AddLog($"{FN.Split(IO.Path.DirectorySeparatorChar).Last} has been ignored!")
                                AddLog("Files cannot be added as source folders!")
                        End Select
                        ' _FileCount counts the dropped file even when it was ignored or failed.
                        _FileCount += 1
                        FrmMain.Refresh()
                        Application.DoEvents()
                    Else

                        Try
                            ' Subfolders are queued before this folder's files are handled; in
                            ' DELETE mode they are also kept for the final folder pass.
                            Dim SFolders() As String = Directory.GetDirectories(FN)
                            If SFolders.Count > 0 Then

                                CurrentFilename = $"Reading folders of {FN.Split(IO.Path.DirectorySeparatorChar).Last}"
                                FrmMain.Refresh()
                                Application.DoEvents()

                                ' SubFolderCount is reused as a 1-based position for the second
                                ' ring, first over the subfolders and then over the files.
                                SubFolderCount = 1
                                For Each SF As String In SFolders
                                    If _StopOp = True Then Exit For
                                    Try
                                        SetProgress2(SFolders.Count, SubFolderCount)
                                        SubFolders.Add(SF)
                                        If ActivityMode = ActivityModeOptions.DELETE Then FoldersToDelete.Add(SF)
                                    Catch ex As Exception
                                        AddLog($"Error reading folder: {SF}")
                                        _ErrorCount += 1
                                        FrmMain.Refresh()
                                        Application.DoEvents()
                                    End Try
                                    _FolderCount += 1
                                    SubFolderCount += 1
                                    FrmMain.Refresh()
                                    Application.DoEvents()
                                    ' Exit Do leaves the whole walk, not just this loop, once
                                    ' _Running has been cleared.
                                    If _Running = False Then Exit Do
                                Next
                            End If

                        Catch ex As Exception
                            AddLog("Error processing folders of: " & FN)
                            _ErrorCount += 1
                            FrmMain.Refresh()
                            Application.DoEvents()
                        End Try

                        Try
                            CurrentFilename = $"Reading files of {FN.Split(IO.Path.DirectorySeparatorChar).Last}"
                            FrmMain.Refresh()
                            Application.DoEvents()
                            ' GetFiles lists only this folder's own files; deeper files are
                            ' reached in later passes.
                            Dim Files() As String = Directory.GetFiles(FN)
                            CurrentFileCount = Files.Count

                            ' A dark row with the folder path heads that folder's file rows in the
                            ' report; folders without files get no row.
                            If ActivityMode = ActivityModeOptions.REPORT And Files.Count > 0 Then
                                Using sw As New StreamWriter(ReportFile, True)
                                    With sw
                                        .WriteLine($"<tr><td class=""bg-black text-white"" colspan=""3"">{FN}</td></tr>")
                                        .Close()
                                    End With
                                End Using
                            End If

                            If Files.Count > 0 Then
                                SubFolderCount = 1

                                For Each F As String In Files
                                    If _StopOp = True Then Exit For

                                    ' The second-to-last path segment, which is the name of the
                                    ' folder holding the file.
                                    CurrentFolder = F.Split(IO.Path.DirectorySeparatorChar)(F.Split(IO.Path.DirectorySeparatorChar).Count - 2)

                                    Try
                                        _Path = F
                                        CurrentFilename = F.Split(IO.Path.DirectorySeparatorChar).Last
                                        ' Each log line is a bracketed size from ConvertBytes
                                        ' followed by the file name.
                                        AddLog(ConvertBytes(FileLen(F)) & CurrentFilename)
                                        ' Adds the file's size in megabytes, rounded to a whole
                                        ' number by CLng.
                                        CurrentSpace += CLng(FileLen(F) / 1024 / 1024)
                                        SetProgress2(Files.Count, SubFolderCount)

                                        Select Case ActivityMode
                                            Case ActivityModeOptions.COPY
                                                Try
                                                    ' ExtractPath keeps the folder part of the source
                                                    ' path, and BuildNewFolderPath mirrors it under
                                                    ' CopyPath, creating folders as needed.
                                                    NewPath = BuildNewFolderPath(ExtractPath(_Path))

                                                    ' Files take one of three copy routes by size. Files
                                                    ' of 1 GiB and over go through FileSystem.CopyFile
                                                    ' with all dialogs shown. Files from 500000 bytes up
                                                    ' to 1 GiB are streamed here in 1 MiB blocks so the
                                                    ' third ring moves. Smaller files use FileCopy.
                                                    If FileLen(F) >= 1073741824 Then
                                                        My.Computer.FileSystem.CopyFile(_Path, NewPath & CurrentFilename, Microsoft.VisualBasic.FileIO.UIOption.AllDialogs)
                                                    ElseIf FileLen(F) >= 500000 And FileLen(F) < 1073741824 Then
                                                        Using inStream As New FileStream(_Path, FileMode.Open, FileAccess.Read)
                                                            Using outStream As New FileStream(NewPath & CurrentFilename, FileMode.Create)
                                                                ' FileMode.Create replaces an existing target file
                                                                ' of the same name.
                                                                length = inStream.Length()
                                                                While inStream.Position < length
                                                                    read = inStream.Read(buffer, 0, 1048576)
                                                                    outStream.Write(buffer, 0, read)
                                                                    ' Example: after the first block of a 3 MiB file,
                                                                    ' Position is 1048576 of 3145728, so the copy ring
                                                                    ' shows a third of the current sub angle.
                                                                    SetProgress3(length, inStream.Position)
                                                                    FrmMain.Refresh()
                                                                    Application.DoEvents()
                                                                End While
                                                                SetProgress3(0, 0)
                                                                outStream.Flush()
                                                            End Using
                                                        End Using
                                                    Else
                                                        FileCopy(_Path, NewPath & CurrentFilename)
                                                    End If

                                                Catch ex As Exception
                                                    If ActivityMode = ActivityModeOptions.DELETE Then
                                                        AddLog("Error deleting file " & _Path.Split(IO.Path.DirectorySeparatorChar).Last)
                                                    Else
                                                        AddLog("Error copying file " & _Path.Split(IO.Path.DirectorySeparatorChar).Last)
                                                    End If
                                                    FrmMain.Refresh()
                                                    Application.DoEvents()
                                                    ' Copy failures raise the local ErrorCount, which
                                                    ' drives the error sound and the "with N error(s)"
                                                    ' message, not _ErrorCount.
                                                    ErrorCount += 1
                                                End Try

                                            Case ActivityModeOptions.DELETE
                                                Try
                                                    If WipeData Then
                                                        Select Case _Path.Split(".").Last.ToLower
                                                            Case "exe", "doc", "xls", "docx", "xlsx", "txt", "html", "php", "css", "xml", "sql", "vb", "js"
                                                                CurrentFilename = "Wiping... " & F.Split(IO.Path.DirectorySeparatorChar).Last
                                                                WipeFile(_Path)
                                                        End Select

                                                    End If

                                                    Try
                                                        Kill(_Path)
                                                    Catch ex As Exception
                                                        Dim Fi As New FileInfo(_Path)
                                                        _ErrorCount += 1
                                                        ' A read-only file gets one retry after
                                                        ' RemoveReadOnlyAttribute clears the flag; other
                                                        ' failures fall back to FileSystem.DeleteFile.
                                                        If Fi.IsReadOnly Then
                                                            If RemoveReadOnlyAttribute(_Path) Then
                                                                AddLog("File was readonly! Attribute removed with success!")

                                                                Try
                                                                    Kill(_Path)
                                                                Catch exe As Exception
                                                                    AddLog($"Error: {exe.Message}")
                                                                End Try


                                                            Else
                                                                AddLog("File is readonly, and cannot be fixed automatically!")
                                                            End If
                                                        Else
                                                            Try
                                                                My.Computer.FileSystem.DeleteFile(_Path, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                                                            Catch exc As Exception
                                                                AddLog($"Error deleting file: {F}")
                                                                FrmMain.Refresh()
                                                                Application.DoEvents()
                                                            End Try

                                                        End If
                                                    End Try
                                                Catch ex As Exception
                                                    If ActivityMode = ActivityModeOptions.DELETE Then
                                                        AddLog("Error deleting file " & _Path.Split(IO.Path.DirectorySeparatorChar).Last)
                                                    Else
                                                        AddLog("Error copying file " & _Path.Split(IO.Path.DirectorySeparatorChar).Last)
                                                    End If
                                                    FrmMain.Refresh()
                                                    Application.DoEvents()
                                                    ErrorCount += 1
                                                End Try

                                            Case ActivityModeOptions.REPORT
                                                Using sw As New StreamWriter(ReportFile, True)
                                                    With sw
                                                        ' The Type column is the text after the last dot in
                                                        ' upper case; a name without a dot shows in full.
                                                        .WriteLine($"<tr><td>{CurrentFilename}</td><td>{CurrentFilename.Split(".").Last.ToUpper}</td><td>" &
                                                                   ConvertBytes(FileLen(F)) & "</td></tr>")
                                                        .Close()
                                                    End With
                                                End Using
                                        End Select

                                    Catch ex As Exception
                                        AddLog("Error processing file: " & F)
                                        _ErrorCount += 1
                                        FrmMain.Refresh()
                                        Application.DoEvents()
                                    End Try
                                    SubFolderCount += 1
                                    ' _FileCount grows for every listed file, whether or not its
                                    ' action succeeded.
                                    _FileCount += 1
                                    FrmMain.Refresh()
                                    Application.DoEvents()
                                    If _Running = False Then Exit Do
                                Next
                            End If

                        Catch ex As Exception
                            AddLog("Error processing files of: " & FN)
                            _ErrorCount += 1
                            FrmMain.Refresh()
                            Application.DoEvents()
                        End Try

                        ' Only folders advance FolderCount, the numerator of the main ring.
                        FolderCount += 1
                        If _Running = False Then Exit Do
                    End If

                Next
                Folders.Clear()

                ' The main ring restarts for each depth level.
                FolderCount = 0
                If SubFolders.Count > 0 Then
                    For FLC = 0 To SubFolders.Count - 1
                        Folders.Add(SubFolders(FLC))
                        If _StopOp = True Then Exit For
                        If _Running = False Then Exit Do
                    Next
                    ' The folder count of each new level becomes one point of the graph.
                    AddDataPoint(Folders.Count)
                    AddLog("New round with: " & Folders.Count & " folders")
                    FrmMain.Refresh()
                    Application.DoEvents()
                    SubFolders.Clear()
                End If
            Loop
        End If

        '* Finish the report
        If ActivityMode = ActivityModeOptions.REPORT Then
            ' The footer closes the table and adds the total from CurrentSpace in Sizes format; it
            ' is written even after a stop.
            Using sw As New StreamWriter(ReportFile, True)
                With sw
                    .WriteLine("<tr><td colspan=""3""></td></tr>")
                    .WriteLine("<tr><td colspan=""2"" class=""text-end"">Total:</td><td>" & Sizes(CurrentSpace) & "</td></tr>")
                    .WriteLine("</tbody></table></body></html>")
                    .Close()
                End With
            End Using
        End If

        '* Set the Progressbar values to 0
        SetProgress1(0, 0)
        SetProgress2(0, 0)
        SetProgress3(0, 0)

        ' Folder removal runs only in DELETE mode, and only when no stop was requested.
        If ActivityMode = ActivityModeOptions.DELETE And _StopOp = False Then
            AddLog("Deleting " & FoldersToDelete.Count & " folders...")
            Dim FCount As Integer = 0
            ' FoldersToDelete is in discovery order, shallow to deep, so walking it backwards
            ' removes children before their parents. RmDir removes only empty folders; on failure
            ' the code falls back to DeleteDirectory with all contents.
            For Fl = FoldersToDelete.Count - 1 To 0 Step -1
                If _StopOp = True Then Exit For
                CurrentFilename = FoldersToDelete(Fl).ToString.Split(IO.Path.DirectorySeparatorChar).Last
                ' Example: with 5 folders, Max is 4 and the main angle goes 0, 90, 180, 270, 360.
                ' With a single folder, Max is 0 and the rings stay at 0.
                SetProgress1(FoldersToDelete.Count - 1, FCount)
                SetProgress2(FoldersToDelete.Count - 1, FCount)
                FCount += 1
                FrmMain.Refresh()
                Application.DoEvents()

                Try
                    RmDir(FoldersToDelete(Fl).ToString)

                Catch ex As Exception
                    AddLog("Error deleting folder!")
                    Try
                        AddLog("Trying to delete the folder with windows...")
                        My.Computer.FileSystem.DeleteDirectory(FoldersToDelete(Fl).ToString, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    Catch exc As Exception
                        AddLog("ERROR: " & exc.Message)
                    End Try
                End Try
            Next
            FoldersToDelete.Clear()
            '* Failsafe
            '* Try once more on the source folders themselves
            For Each sf In Fld
                Try
                    ' The dropped roots were never put in FoldersToDelete, so they are removed
                    ' only here.
                    RmDir(sf)

                Catch ex As Exception
                    Try
                        My.Computer.FileSystem.DeleteDirectory(sf, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    Catch exc As Exception
                        AddLog("ERROR: " & exc.Message)
                    End Try
                End Try

            Next
        End If

        ' A stopped run clears all three work lists so the next run starts empty, then plays the
        ' completion sound.
        If _StopOp = True Then
            Folders.Clear()
            SubFolders.Clear()
            FoldersToDelete.Clear()

            AddLog("Process Canceled by User!")
            If EmitAlerts Then PlaySound(Sounds.Snd_Complete_OK)

        Else
            SetProgress1(0, 0)
            SetProgress2(0, 0)
            SetProgress3(0, 0)

            '* Make the final sound
            If ErrorCount > 0 Then
                ' Only the local ErrorCount, raised by the per-file copy and delete handlers,
                ' decides between the error sound and the completion sound.
                If EmitAlerts Then PlaySound(Sounds.Snd_Error)
                If ActivityMode = ActivityModeOptions.DELETE Then
                    AddLog("Delete complete with " & ErrorCount & " error(s)")
                Else
                    ' Every mode except DELETE reports as a copy here.
                    AddLog("Copy complete with " & ErrorCount & " error(s)")
                End If

            Else
                If EmitAlerts Then PlaySound(Sounds.Snd_Complete_OK)
                If ActivityMode = ActivityModeOptions.DELETE Then
                    AddLog("Delete complete!")
                Else
                    AddLog("Copy complete!")
                End If

            End If
        End If

        '* Reset the words on the screen
        Select Case ActivityMode
            ' No case covers REPORT or CLEANTEMP, so after those runs CurrentFilename keeps its
            ' last value.
            Case ActivityModeOptions.CALCULATE
                CurrentFilename = "Drag a folder to calculate"
            Case ActivityModeOptions.COPY
                CurrentFilename = "Drag a folder to copy"
            Case ActivityModeOptions.DELETE
                CurrentFilename = "Drag a folder to delete"
        End Select


        '* Finishing the report
        Dim LineWidth As Integer = 48
        ' The box is 48 characters wide, with two border characters and 46 inside. Labels are
        ' padded to 12, and the path name is cut to 34 characters by TruncateText.
        Dim ColWidth As Integer = 12
        AddLog("")
        AddLog("╔" & New String("═", LineWidth - 2) & "╗")
        AddLog("║" & CenterText("REPORT", LineWidth - 2) & "║")
        AddLog("╠" & New String("═", LineWidth - 2) & "╣")
        AddLog("║" & PadText("Path".PadRight(ColWidth) & ":" & TruncateText(Fld(0).Split(IO.Path.DirectorySeparatorChar).Last, LineWidth - ColWidth - 2), LineWidth - 2) & "║")
        AddLog("║" & PadText("Folders".PadRight(ColWidth) & ":" & _FolderCount.ToString, LineWidth - 2) & "║")
        AddLog("║" & PadText("Files".PadRight(ColWidth) & ":" & _FileCount, LineWidth - 2) & "║")
        AddLog("║" & PadText("Errors".PadRight(ColWidth) & ":" & _ErrorCount, LineWidth - 2) & "║")
        AddLog("║" & PadText("Space Used".PadRight(ColWidth) & ":" & Sizes(CurrentSpace), LineWidth - 2) & "║")
        ' Elapsed prints as hh:mm:ss.fffffff, and the part before the dot drops the fraction, so
        ' "00:01:23.4567890" becomes "00:01:23".
        AddLog("║" & PadText("Total Time".PadRight(ColWidth) & ":" & _StopWatch.Elapsed.ToString.Split(".").First, LineWidth - 2) & "║")
        AddLog("╚" & New String("═", LineWidth - 2) & "╝")
        AddLog("")
        _Path = ""
        CurrentSpace = 0
        CurrentFolder = ""
        ' Reset already stops the stopwatch and sets it to zero for the next run.
        _StopWatch.Reset()
        _StopWatch.Stop()
        ResetDataPoint()
        MaxFolderCount = 0
        ' Clearing _Running and _StopOp last leaves the module ready for another call.
        _Running = False
        _StopOp = False

        '* Refresh the screen
        FrmMain.Refresh()
    End Sub


    ''' <summary>
    ''' The left padding is half the spare width, rounded down by integer division, and the rest
    ''' goes on the right. Example: "REPORT" in 46 gets 20 spaces on each side. Text longer than
    ''' width comes back unchanged.
    ''' </summary>
    Function CenterText(ByVal text As String, ByVal width As Integer) As String
        Dim textWithPadding As String = text.PadLeft(((width - text.Length) \ 2) + text.Length)
        Return textWithPadding.PadRight(width)
    End Function

    Function PadText(ByVal text As String, ByVal width As Integer) As String
        Return text.PadRight(width)
    End Function

    ''' <summary>
    ''' Keeps maxLength - 3 characters plus "...", so the result is exactly maxLength long; with 34
    ''' it keeps 31. A maxLength below 3 gives Substring a negative length, which throws.
    ''' </summary>
    Function TruncateText(ByVal text As String, ByVal maxLength As Integer) As String
        If text.Length > maxLength Then
            Return text.Substring(0, maxLength - 3) & "..." ' Truncate text and append ellipsis if necessary
        Else
            Return text
        End If
    End Function


    ''' <summary>
    ''' Turns done over total into degrees rounded to 3 decimals; a Max of 0 or less resets the
    ''' ring. Example: 1 of 3 gives 120.
    ''' </summary>
    Private Sub SetProgress1(ByVal Max As Long, ByVal Value As Long)
        '* This function set the value of the first progress ring and calculate the complete progress
        If Max > 0 Then
            ProgressValueMain = Math.Round(Value * 360.0F / Max, 3)
        Else
            ProgressValueMain = 0
        End If
    End Sub

    ''' <summary>
    ''' Once the main ring is past 5 degrees, the sub ring is scaled to the main angle so it never
    ''' runs ahead of it; before that it spans the full 360. Example: main 90 with 3 of 6 items
    ''' gives 45, and main 0 with 3 of 6 gives 180.
    ''' </summary>
    Private Sub SetProgress2(ByVal Max As Long, ByVal Value As Long)
        '* This Function set the value of the second progress ring and calculate the current progress
        If Max > 0 Then
            If ProgressValueMain > 5 Then   '* We are processing inside a folder
                ProgressValueSub = Math.Round(Value * ProgressValueMain / Max)    '* If the total progress is more than 5 degrees
            Else        '* We have to process a new folder
                ProgressValueSub = Math.Round(Value * 360.0F / Max)  '* If the total progress is not more than 5 degrees
            End If
        Else
            ProgressValueSub = 0
        End If
    End Sub

    ''' <summary>
    ''' Scales to the sub angle. While that angle is 0, the value is left as it was rather than
    ''' reset. Example: sub 45 with 512 of 1024 bytes gives 22.5, which Math.Round's default to-even
    ''' rounding makes 22.
    ''' </summary>
    Private Sub SetProgress3(ByVal Max As Long, ByVal Value As Long)
        '* This Function set the value of the third progress ring and calculate the current progress
        If Max > 0 Then
            If ProgressValueSub > 0 Then
                ProgressValueCopy = Math.Round(Value * ProgressValueSub / Max)
            End If
        Else
            ProgressValueCopy = 0
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds under CopyPath the part of SourcePath from _SourceFolder's own name onward,
    ''' creating each level in turn, and returns CopyPath joined to that rebuilt part. Example:
    ''' "D:\data\photos" has 3 segments, so building starts at index 2; for "D:\data\photos\2020\"
    ''' it creates CopyPath\photos, then CopyPath\photos\2020. Creation errors are swallowed, so a
    ''' missing folder only shows up when the copy fails.
    ''' </summary>
    Private Function BuildNewFolderPath(SourcePath As String) As String

        '* This function creates the folders that do not exist in the destination path
        Dim FolderStack As String() = SourcePath.Split(IO.Path.DirectorySeparatorChar)

        Dim NewFolder As String = String.Empty
        For c = _SourceFolder.Split(IO.Path.DirectorySeparatorChar).Count - 1 To UBound(FolderStack)
            NewFolder &= FolderStack(c) & IO.Path.DirectorySeparatorChar
            Try
                IO.Directory.CreateDirectory(CopyPath & IO.Path.DirectorySeparatorChar & NewFolder)

            Catch ex As Exception
            End Try
        Next
        Return CopyPath & IO.Path.DirectorySeparatorChar & NewFolder

    End Function

    ''' <summary>
    ''' Picks the largest unit, up to GB, that keeps the whole number under 1024, using integer
    ''' division, and pads the number to 4 characters inside brackets so log columns line up.
    ''' Example: 1536 gives "[   1 KB] ", and 5368709120 gives "[   5 GB] ".
    ''' </summary>
    Public Function ConvertBytes(ByVal bytes As Long) As String
        Dim c As String = ""
        If bytes < 1024 Then
            c = "[" & bytes.ToString.PadLeft(4, " ") & " B ] "
        Else
            Dim kb As Long = bytes \ 1024
            If kb < 1024 Then
                c = "[" & kb.ToString.PadLeft(4, " ") & " KB] "
            Else
                Dim mb As Long = kb \ 1024
                If mb < 1024 Then
                    c = "[" & mb.ToString.PadLeft(4, " ") & " MB] "
                Else
                    Dim gb As Long = mb \ 1024
                    c = "[" & gb.ToString.PadLeft(4, " ") & " GB] "
                End If
            End If
        End If
        Return c
    End Function

    ''' <summary>
    ''' Empties a folder depth-first: it deletes the folder's files, then empties each subfolder by
    ''' recursion and removes it with Directory.Delete, while the folder passed in stays. A missing
    ''' folder does nothing. _StopOp is checked for each file and around each subfolder, so a stop
    ''' unwinds every level of the recursion.
    ''' </summary>
    Public Sub DeleteFilesInDirectory(ByVal directoryPath As String)
        If Directory.Exists(directoryPath) Then
            ' Delete files in the directory
            Try
                For Each filePath As String In Directory.GetFiles(directoryPath)
                    If _StopOp = True Then Exit Sub
                    CurrentFilename = filePath.Split(IO.Path.DirectorySeparatorChar).Last

                    Try
                        AddLog(ConvertBytes(FileLen(filePath)) & filePath.Split(IO.Path.DirectorySeparatorChar).Last)
                    Catch ex As Exception
                    End Try

                    ' The size in whole megabytes, added to CurrentSpace only if the delete
                    ' succeeds.
                    Dim FileSize As Single = CLng(FileLen(filePath) / 1024 / 1024)
                    Try
                        File.Delete(filePath)
                        CurrentSpace += FileSize
                        _FileCount += 1
                    Catch ex As Exception
                        AddLog($"Could not delete file: {directoryPath.Split(IO.Path.DirectorySeparatorChar).Last}{IO.Path.DirectorySeparatorChar}{filePath.Split(IO.Path.DirectorySeparatorChar).Last}. Error: {ex.Message}")
                        _ErrorCount += 1
                    End Try
                    FrmMain.Refresh()
                    Application.DoEvents()
                Next

                ' Recursively delete files in subdirectories
                For Each subdirectoryPath As String In Directory.GetDirectories(directoryPath)
                    If _StopOp = True Then Exit Sub
                    Try
                        AddLog(subdirectoryPath.Split(IO.Path.DirectorySeparatorChar).Last)
                    Catch ex As Exception
                    End Try
                    DeleteFilesInDirectory(subdirectoryPath)
                    If _StopOp = True Then Exit Sub
                    ' If the folder is empty after removing files, make sure to remove it
                    Try
                        ' The True flag lets this delete succeed even if files remain after the
                        ' pass above.
                        Directory.Delete(subdirectoryPath, True) ' Set to true to delete non-empty directories
                    Catch ex As Exception
                        AddLog($"Could not delete directory: {subdirectoryPath}. Error: {ex.Message}")
                        _ErrorCount += 1
                    End Try
                Next
            Catch ex As Exception
                AddLog($"An error occurred while processing directory: {directoryPath}. Error: {ex.Message}")
                _ErrorCount += 1
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears the cache folders of three browsers under the local application data folder through
    ''' DeleteFilesInDirectory, checking _StopOp between browsers. Paths that don't exist are
    ''' skipped by DeleteFilesInDirectory without a log line.
    ''' </summary>
    Public Sub DeleteBrowserTempFiles()

        ' Remove Chrome temporary files
        AddLog("Clean Chrome...")
        Dim chromeCachePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Google\Chrome\User Data\Default\Cache")
        DeleteFilesInDirectory(chromeCachePath)
        If _StopOp = True Then Exit Sub
        ' Remove Firefox temporary files
        AddLog("Clean Firefox...")
        Dim firefoxCachePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Mozilla\Firefox\Profiles")
        If Directory.Exists(firefoxCachePath) Then
            ' The cache2 subfolder of every profile folder is emptied. The stop flag isn't checked
            ' between profiles here, but each call returns early once it is set.
            For Each profileFolder As String In Directory.GetDirectories(firefoxCachePath)
                DeleteFilesInDirectory(Path.Combine(profileFolder, "cache2"))
            Next
        End If
        If _StopOp = True Then Exit Sub
        ' Remove Edge temporary files
        AddLog("Clean Edge...")
        Dim edgeCachePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Microsoft\Edge\User Data\Default\Cache")
        DeleteFilesInDirectory(edgeCachePath)

    End Sub


End Module
