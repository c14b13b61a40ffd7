Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test drives the window as a user would: the menu by presses at its items, a drop by the
''' window's own drop event, on FrmMain's default instance, the one that MainModule refreshes.
''' </summary>
Public Class DropTests
    Implements IDisposable

    ''' <summary>
    ''' Every test shares this one form, so mode, options and Log carry over between tests;
    ''' parallelization is off so that they never touch it at once.
    ''' </summary>
    Private ReadOnly Window As FrmMain = Global.LanteTo.My.MyProject.Forms.FrmMain
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own uniquely named folder.
    ''' </summary>
    Private ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "lanteto-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        ' Showing the form creates its handle and raises Load, and DoEvents lets the queued
        ' startup messages run before the first press.
        Window.Show()
        Application.DoEvents()
        ' Output goes inside Work so that Dispose removes it with everything else.
        CopyPath = Path.Combine(Work, "out")
        Directory.CreateDirectory(CopyPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Work, True)
    End Sub

    Private Sub Raise(ByVal Name As String, ByVal Args As EventArgs)
        ' Calls Control's protected OnX method by reflection, which raises the event the form
        ' handles, the same route real input takes. Name must be a method that takes one
        ' EventArgs.
        GetType(Control).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Window, {Args})
    End Sub

    Private Sub Press(ByVal Column As Integer, ByVal Row As Integer)
        Dim Item As Rectangle = FrmMain.ItemRect(Column, Row)
        ' Presses 5 pixels inside the item's top-left corner, with the left button, as one click.
        Raise("OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, Item.X + 5, Item.Y + 5, 0))
    End Sub

    ''' <summary>Opens the menu, its item Part, presses Row of that part and closes the menu.</summary>
    Private Sub Choose(ByVal Part As Integer, ByVal Row As Integer)
        ' The last Press closes the menu again; since Press(0, 0) toggles, a menu left open would
        ' make the next Choose close it instead.
        Press(0, 0) : Press(0, Part) : Press(1, Row) : Press(0, 0)
    End Sub

    Private Sub Drop(ByVal Mode As ActivityModeOptions, ByVal ParamArray Paths() As String)
        ' Mode rows are the enum value + 1 in column 1, as Paint draws them.
        Choose(1, Mode + 1)
        ' The paths travel as a FileDrop string array, and the handler takes the first as the
        ' source folder.
        Raise("OnDragDrop", New DragEventArgs(New DataObject(DataFormats.FileDrop, Paths), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    ''' <summary>A folder with a file, and a subfolder with two more.</summary>
    Private Function Tree(Optional ByVal Name As String = "src") As String
        Dim Root As String = Path.Combine(Work, Name)
        Directory.CreateDirectory(Path.Combine(Root, "sub"))
        File.WriteAllText(Path.Combine(Root, "a.txt"), "alpha")
        ' 300 bytes, 0 to 255 followed by 0 to 43, matching the 300 B row the report test expects.
        File.WriteAllBytes(Path.Combine(Root, "sub", "b.dat"), Enumerable.Range(0, 300).Select(Function(N) CByte(N Mod 256)).ToArray)
        File.WriteAllText(Path.Combine(Root, "sub", "c.txt"), "gamma")
        Return Root
    End Function

    Private Function Snapshot(ByVal Root As String) As String()
        ' Relative names paired with Base64 content and sorted, so two trees compare equal when
        ' they hold the same files with the same bytes, whatever order they are listed in.
        Return Directory.GetFiles(Root, "*", SearchOption.AllDirectories).Select(Function(F) F.Substring(Root.Length) & ":" & Convert.ToBase64String(File.ReadAllBytes(F))).OrderBy(Function(F) F).ToArray
    End Function

    Private Shared Function Summary(ByVal Name As String, ByVal Value As Integer) As String
        ' Rebuilds a log summary row: the name padded to 12, a colon, the value, all padded to 46
        ' between the borders. For example, Summary("Files", 3) is "║Files       :3" plus padding
        ' and "║".
        Return "║" & (Name.PadRight(12) & ":" & Value).PadRight(46) & "║"
    End Function

    <Fact>
    Public Sub CopyRecreatesTheTreeUnderCopyPathAndIgnoresALoneFile()
        Dim Root As String = Tree()
        ' An upper bound of 1048576 gives 1048577 bytes, just over 1 MB; seed 7 makes the content
        ' the same on every run. The file is then made read-only, and the copy must still match.
        Dim Big(1048576) As Byte
        Call New Random(7).NextBytes(Big)
        File.WriteAllBytes(Path.Combine(Root, "sub", "big.bin"), Big)
        File.SetAttributes(Path.Combine(Root, "sub", "big.bin"), FileAttributes.ReadOnly)

        Drop(ActivityModeOptions.COPY, Root)
        Assert.Equal(Snapshot(Root), Snapshot(Path.Combine(CopyPath, "src")))

        Dim Lone As String = Path.Combine(Root, "a.txt")
        ' A lone file dropped in COPY mode is logged as ignored, and stays in place without being
        ' copied.
        Drop(ActivityModeOptions.COPY, Lone)
        Assert.Contains("a.txt has been ignored!", Log.Cast(Of String))
        Assert.Equal("alpha", File.ReadAllText(Lone))
        Assert.False(File.Exists(Path.Combine(CopyPath, "a.txt")))
    End Sub

    <Fact>
    Public Sub DeleteWithWipeRemovesTheTreeAndTheDroppedFolder()
        Dim Root As String = Tree()
        File.SetAttributes(Path.Combine(Root, "sub", "c.txt"), FileAttributes.ReadOnly)
        ' Options row 2 flips WipeData; no other test flips it, so on the shared form it is On for
        ' this drop.
        Choose(2, 2)

        Drop(ActivityModeOptions.DELETE, Root)
        Assert.False(Directory.Exists(Root))
    End Sub

    <Fact>
    Public Sub CalculateCountsWithoutChangesAndStartsFromNoErrors()
        ' A path that does not exist must count an error, and the summary below must then report
        ' Errors 0, which shows the counters restart with each drop.
        Drop(ActivityModeOptions.CALCULATE, Path.Combine(Work, "gone"))
        Assert.NotEqual(0, _ErrorCount)

        Dim Root As String = Tree()
        ' Covers the whole work folder, so any write made by CALCULATE, even under CopyPath, would
        ' show.
        Dim Before As String() = Snapshot(Work)
        Drop(ActivityModeOptions.CALCULATE, Root)
        Assert.Equal(Before, Snapshot(Work))
        ' The tree has one subfolder and three files.
        Assert.Contains(Summary("Folders", 1), Log.Cast(Of String))
        Assert.Contains(Summary("Files", 3), Log.Cast(Of String))
        Assert.Contains(Summary("Errors", 0), Log.Cast(Of String))
    End Sub

    <Fact>
    Public Sub ReportListsEachFolderAndFileOnTheDesktop()
        Dim Desktop As String = FileIO.SpecialDirectories.Desktop
        ' The Desktop folder may not exist, for example on a machine without a desktop session.
        Directory.CreateDirectory(Desktop)
        ' The unique work folder name makes the report's name unique, so Single finds exactly this
        ' report.
        Dim Name As String = Path.GetFileName(Work)
        Dim Root As String = Tree(Name)

        Drop(ActivityModeOptions.REPORT, Root)
        Dim Report As String = Directory.GetFiles(Desktop, Name & "*.html").Single
        Dim Html As String = File.ReadAllText(Report)
        File.Delete(Report)
        Assert.Contains($"colspan=""3"">{Root}</td>", Html)
        Assert.Contains($"colspan=""3"">{Path.Combine(Root, "sub")}</td>", Html)
        ' Sizes appear as ConvertBytes formats them; a 5-byte file shows as "[   5 B ] ".
        Assert.Contains("<tr><td>a.txt</td><td>TXT</td><td>[   5 B ] </td></tr>", Html)
        Assert.Contains("<tr><td>b.dat</td><td>DAT</td><td>[ 300 B ] </td></tr>", Html)
        Assert.Contains("<tr><td>c.txt</td><td>TXT</td><td>[   5 B ] </td></tr>", Html)
        ' Files totalling a few hundred bytes are shown as 0 MB.
        Assert.Contains("Total:</td><td>0 MB</td>", Html)
    End Sub

    <Fact>
    Public Sub CleanTempEmptiesTheBrowsersCaches()
        Dim Data As String = Path.Combine(Work, "data")
        Dim Caches() As String = {
            Path.Combine(Data, "Google", "Chrome", "User Data", "Default", "Cache"),
            Path.Combine(Data, "Mozilla", "Firefox", "Profiles", "p.default", "cache2"),
            Path.Combine(Data, "Microsoft", "Edge", "User Data", "Default", "Cache")}
        For Each Cache In Caches
            Directory.CreateDirectory(Path.Combine(Cache, "entries"))
            File.WriteAllText(Path.Combine(Cache, "index"), "i")
            File.WriteAllText(Path.Combine(Cache, "entries", "e1"), "e")
        Next
        Dim Saved As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
        ' Set only for the clean and restored in Finally, even if the clean throws, so that later
        ' tests see the original value.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Data)
        Try
            ' Choosing CLEANTEMP runs the clean at once, with no drop.
            Choose(1, ActivityModeOptions.CLEANTEMP + 1)
        Finally
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Saved)
        End Try
        Assert.All(Caches, Sub(Cache) Assert.Empty(Directory.GetFileSystemEntries(Cache)))
        ' Six files: index and e1 in each of the three caches.
        Assert.Contains("Temporary files deleted: 6, space freed: 0 MB", Log.Cast(Of String))
    End Sub

    <Fact>
    Public Sub RulesHoldAtTheirBounds()
        ' Sizes changes unit only above 1024: 1024 stays MB, while 2048 gives 2 GB and 2097152
        ' gives 2 TB.
        Assert.Equal("1024 MB", Sizes(1024))
        Assert.Equal("2 GB", Sizes(2048))
        Assert.Equal("2 TB", Sizes(2097152))
        ' The number is padded to 4 and the unit to 2, and the unit changes at each multiple of
        ' 1024.
        Assert.Equal("[1023 B ] ", ConvertBytes(1023))
        Assert.Equal("[   1 KB] ", ConvertBytes(1024))
        Assert.Equal("[1023 KB] ", ConvertBytes(1048575))
        Assert.Equal("[   1 MB] ", ConvertBytes(1048576))
        Assert.Equal("[   1 GB] ", ConvertBytes(1073741824))
        Assert.Equal({200, 60, 45}, {TextSize("1"), TextSize("123456"), TextSize("1234567")})
        Assert.Equal(New String(" "c, 20) & "REPORT" & New String(" "c, 20), CenterText("REPORT", 46))
        ' With an odd amount of padding, the extra space goes on the right.
        Assert.Equal(" ab  ", CenterText("ab", 5))
        Assert.Equal("abcdef", TruncateText("abcdef", 6))
        ' Text longer than the limit is cut to limit - 3 characters plus "..."; text that fits
        ' exactly is kept whole.
        Assert.Equal("abc...", TruncateText("abcdefg", 6))
    End Sub

End Class
