''' <summary>
''' Drives frmMain as the program creates it, with its saved settings pointed at a temp folder
''' holding src/ (two .txt files, a .log and a .zip) and dst/.
''' </summary>
Public Class frmMainTests
    Implements IDisposable

    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Both paths end with a separator, so src &amp; name builds a file path and src matches the
    ''' text of the form's path label.
    ''' </summary>
    Private ReadOnly src As String = Path.Combine(root, "src") & Path.DirectorySeparatorChar
    Private ReadOnly dst As String = Path.Combine(root, "dst") & Path.DirectorySeparatorChar
    Private ReadOnly form As frmMain
    ' The user's own settings, put back when the test ends.
    Private ReadOnly saved() As String = {GetSetting("AutoZIPGUI", "General", "LastSrcPath", "c:\"),
        GetSetting("AutoZIPGUI", "General", "LastDestPath", "c:\"), GetSetting("AutoZIPGUI", "General", "LastPattern", "*.BAK")}

    ''' <summary>
    ''' The settings are saved before frmMain is created because the form reads them when it loads,
    ''' so it starts on src, dst and *.txt.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(src)
        Directory.CreateDirectory(dst)
        For Each name As String In {"a.txt", "b.txt", "c.log", "d.zip"}
            File.WriteAllText(src & name, "content of " & name)
        Next
        SaveSetting("AutoZIPGUI", "General", "LastSrcPath", src)
        SaveSetting("AutoZIPGUI", "General", "LastDestPath", dst)
        SaveSetting("AutoZIPGUI", "General", "LastPattern", "*.txt")
        form = New frmMain
        form.Show()
    End Sub

    ''' <summary>
    ''' lstFiles holds FileInfo items, and this counts the checked ones.
    ''' </summary>
    Private Function CheckedCount() As Integer
        Return form.lstFiles.CheckedItems.Count
    End Function

    ''' <summary>
    ''' At start only the two .txt files are listed, and both are checked. Typing a pattern relists
    ''' the files at once with every match checked, but a file added later appears only after
    ''' Refresh.
    ''' </summary>
    <Fact>
    Public Sub StartListsMatchingFilesAllCheckedUnderNameAndVersion()
        Assert.StartsWith("AutoZIP (v.", form.Text)
        Assert.Equal(2, form.lstFiles.Items.Count)
        Assert.Equal(2, CheckedCount())
        form.txtPattern.Text = "*.*"
        Assert.Equal(4, CheckedCount())
        File.WriteAllText(src & "e.txt", "new")
        form.cmdRefresh.PerformClick()
        Assert.Equal(5, CheckedCount())
    End Sub

    ''' <summary>
    ''' Select All checks the two listed .txt files again, and Same as source copies the source
    ''' path, trailing separator included, into the destination label.
    ''' </summary>
    <Fact>
    Public Sub NoneAllAndSameAsSource()
        form.cmdSelectNone.PerformClick()
        Assert.Equal(0, CheckedCount())
        form.cmdSelectAll.PerformClick()
        Assert.Equal(2, CheckedCount())
        form.cmdSameAsSrc.PerformClick()
        Assert.Equal(src, form.lblDestPath.Text)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub CreateZipsArchivesCheckedFilesAndUnchecksThem(ByVal deleteSources As Boolean)
        ' Listing all four files and then unchecking c.log leaves a.txt, b.txt and d.zip checked.
        form.txtPattern.Text = "*.*"
        form.lstFiles.SetItemChecked(form.lstFiles.Items.IndexOf(form.lstFiles.Items.Cast(Of FileInfo).First(Function(f) f.Name = "c.log")), False)
        form.chkDeleteSourceFiles.Checked = deleteSources
        form.cmdGO.PerformClick()
        ' Sorted because GetFiles gives no fixed order; d.zip produces no archive even though it
        ' was checked.
        Assert.Equal({dst & "a.txt.zip", dst & "b.txt.zip"}, Directory.GetFiles(dst).OrderBy(Function(f) f).ToArray())
        ' Sources are removed only when the delete box is ticked, and c.log (unchecked) and d.zip
        ' (skipped) remain either way.
        Assert.Equal(Not deleteSources, File.Exists(src & "a.txt"))
        Assert.True(File.Exists(src & "c.log") AndAlso File.Exists(src & "d.zip"))
        ' Only the .zip, which is never compressed, stays checked.
        Assert.Equal("d.zip", Assert.Single(form.lstFiles.CheckedItems.Cast(Of FileInfo)).Name)
        ' The form stays open after the job.
        Assert.True(form.Visible)
    End Sub

    <Fact>
    Public Sub ProgressFollowsASourcePastTwoGigabytes()
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' Both methods are private, so they are called through reflection. 3,000,000,000 is above
        ' Integer.MaxValue, so the sizes are Long, and 1,500,000,000 of 3,000,000,000 gives 50%.
        GetType(frmMain).GetMethod("CompressionStart", flags).Invoke(form, New Object() {dst & "db.bak.zip", 3000000000L})
        GetType(frmMain).GetMethod("CompressionProgress", flags).Invoke(form, New Object() {src & "db.bak", 1500000000L, 3000000000L})
        Dim progress As Form = DirectCast(GetType(frmMain).GetField("progress", flags).GetValue(form), Form)
        Assert.Equal("AutoZIP - 50%", progress.Text)
    End Sub

    <Fact>
    Public Sub InfoOpensTheAboutBoxAndOkClosesIt()
        Dim seen As String = Nothing
        ' A Windows Forms timer ticks on the UI thread inside the About box's message loop. The
        ' assertions after PerformClick see the timer's work, so the click returns only after the
        ' box has closed.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   ' Stopped first so the handler runs just once.
                                   timer.Stop()
                                   Dim box As AboutBox = Application.OpenForms.OfType(Of AboutBox).Single()
                                   seen = box.lblNameAndVersion.Text
                                   box.cmdOK.PerformClick()
                               End Sub
        timer.Start()
        form.cmdInfo.PerformClick()
        Assert.Equal(form.Text, seen)
        Assert.Empty(Application.OpenForms.OfType(Of AboutBox))
    End Sub

    <Fact>
    Public Sub CloseSavesPathsAndFilterForTheNextStart()
        ' The destination and pattern are set as a user would set them before closing.
        form.lblDestPath.Text = src
        form.txtPattern.Text = "*.log"
        form.cmdClose.PerformClick()
        ' A new form reads the saved settings, and because the source is still src, *.log lists
        ' only c.log.
        Using nextStart As New frmMain
            nextStart.Show()
            Assert.Equal(src, nextStart.lblDestPath.Text)
            Assert.Equal("*.log", nextStart.txtPattern.Text)
            Assert.Equal("c.log", Assert.Single(nextStart.lstFiles.Items.Cast(Of FileInfo)).Name)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is disposed before its folder is deleted, and then the user's saved settings
        ' are written back.
        form.Dispose()
        Directory.Delete(root, True)
        SaveSetting("AutoZIPGUI", "General", "LastSrcPath", saved(0))
        SaveSetting("AutoZIPGUI", "General", "LastDestPath", saved(1))
        SaveSetting("AutoZIPGUI", "General", "LastPattern", saved(2))
    End Sub
End Class
