''' <summary>
''' Runs the built command-line program through CliWorkFolder, which gives every test a fresh src/
''' holding a.txt, b.bin and c.zip next to an empty dst/. Each test then checks the exit code, the
''' printed output and the archives left behind. Every file except the .zip gets its own name.zip
''' archive, holding the file under its own name and carrying the source's write time. Option errors
''' print an ERROR line and produce no archive, while a failure during zipping exits with 255. The
''' last two tests call the program's GetFolderSize and GetMailResourceParts directly, with no
''' process.
''' </summary>
Public Class CLITests

    <Fact>
    Public Sub HelpPrintsUsageWithNameAndVersion()
        Using w As New CliWorkFolder
            ' -h prints the usage text and still exits with 0.
            Dim output As String = w.Run("-h")
            Assert.Equal(0, w.ExitCode)
            Assert.StartsWith("AutoZIP (v.", output)
            Assert.Contains("--sendMailOnDestSize", output)
        End Using
    End Sub

    ''' <summary>
    ''' Without -d the archives are written into the source folder, so the second case looks for
    ''' them in src.
    ''' </summary>
    <Theory>
    <InlineData("-s src -d dst", "dst")>
    <InlineData("-s src", "src")>
    Public Sub EachFileButZipsGetsItsOwnArchive(ByVal args As String, ByVal destFolder As String)
        Using w As New CliWorkFolder
            Dim output As String = w.Run(args)
            Assert.Equal(0, w.ExitCode)
            Dim dest As String = Path.Combine(w.Root, destFolder)
            ' The pattern needs a dot before .zip, so it counts a.txt.zip and b.bin.zip but not
            ' c.zip, which stays unzipped in the source folder in the second case.
            Assert.Equal(2, Directory.GetFiles(dest, "*.*.zip").Length)
            For Each name As String In {"a.txt", "b.bin"}
                Dim zipName As String = Path.Combine(dest, name & ".zip")
                Assert.Contains(name & ".zip", output)
                Assert.Equal(File.ReadAllBytes(w.Src(name)), CliWorkFolder.Unzip(zipName, name))
                ' The archive file carries the source's last write time, not the time it was
                ' created.
                Assert.Equal(File.GetLastWriteTime(w.Src(name)), File.GetLastWriteTime(zipName))
            Next
            Assert.Contains("100%", output)
        End Using
    End Sub

    <Fact>
    Public Sub PatternZipsOnlyMatchingFiles()
        Using w As New CliWorkFolder
            w.Run("-s src/*.txt -d dst")
            Assert.Equal({w.Dest("a.txt.zip")}, Directory.GetFiles(w.Dest("")))
            ' A bare name is looked up in the working folder; braces in it are no format items.
            File.WriteAllText(Path.Combine(w.Root, "r{1}.txt"), "here")
            w.Run("-s r{1}.txt -d dst")
            Assert.Equal(0, w.ExitCode)
            Assert.True(File.Exists(w.Dest("r{1}.txt.zip")))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteSourcesRemovesEachZippedSource()
        Using w As New CliWorkFolder
            w.Run("-s src -d dst --deleteSources")
            ' c.zip is not zipped, so it is the only source left after the other two are deleted.
            Assert.Equal({w.Src("c.zip")}, Directory.GetFiles(w.Src("")))
            Assert.True(File.Exists(w.Dest("a.txt.zip")) AndAlso File.Exists(w.Dest("b.bin.zip")))
        End Using
    End Sub

    ''' <summary>
    ''' Each case trips a different check, and dst stays empty while src still holds c.zip as its
    ''' only .zip, so nothing was written anywhere.
    ''' </summary>
    <Theory>
    <InlineData("-d dst", "Must specify source folder or file using -s parameter.")>
    <InlineData("-s missing/*.txt -d dst", "Can't open source path:")>
    <InlineData("-s src -d missing", "Can't open destination path:")>
    <InlineData("-s src -d dst --smtp a,b", "Wrong count of --smtp parameter arguments.")>
    <InlineData("-s src -d dst --sendMailOnCompletion sometimes", "Syntax error for parameter --sendMailOnCompletion.")>
    <InlineData("-s src -d dst --sendMailOnDestSize 12X", "Syntax error on --sendMailOnDestSize parameter.")>
    Public Sub InvalidOptionsPrintTheirErrorAndZipNothing(ByVal args As String, ByVal message As String)
        Using w As New CliWorkFolder
            Assert.Contains("ERROR: " & message, w.Run(args))
            Assert.Empty(Directory.GetFiles(w.Dest("")))
            Assert.Single(Directory.GetFiles(w.Src(""), "*.zip"))
        End Using
    End Sub

    <Fact>
    Public Sub RuntimeErrorIsReportedWithItsCauseAndExits255()
        Using w As New CliWorkFolder
            File.WriteAllText(w.Src("x{1}.txt"), "x")
            ' A folder already sits where the archive file should go, so creating x{1}.txt.zip
            ' fails at run time, and both the exception type and the path, braces intact, reach
            ' the output.
            Directory.CreateDirectory(w.Dest("x{1}.txt.zip"))
            Dim output As String = w.Run("-s src/x{1}.txt -d dst")
            Assert.Equal(255, w.ExitCode)
            Assert.Contains("UnauthorizedAccessException", output)
            Assert.Contains("x{1}.txt.zip", output)
        End Using
    End Sub

    ''' <summary>
    ''' Four or five items, and four items with an empty one among them, pass without an error and
    ''' still zip both files, while two items fail in the option error theory.
    ''' </summary>
    <Theory>
    <InlineData("a,b,c,user")>
    <InlineData("a,b,c,user,password")>
    <InlineData("a,,b,c")>
    Public Sub SmtpTakesThreeToFiveNonEmptyItems(ByVal smtp As String)
        Using w As New CliWorkFolder
            Assert.DoesNotContain("ERROR", w.Run("-s src -d dst --smtp " & smtp))
            Assert.Equal(2, Directory.GetFiles(w.Dest("")).Length)
        End Using
    End Sub

    <Fact>
    Public Sub FolderSizeAddsSubfoldersOnlyWhenRecursive()
        Using w As New CliWorkFolder
            ' dst holds 10 bytes directly and 5 more in sub, which gives 15 with the one-argument
            ' call and 10 when subfolders are left out.
            Directory.CreateDirectory(w.Dest("sub"))
            File.WriteAllBytes(w.Dest("x"), New Byte(9) {})
            File.WriteAllBytes(Path.Combine(w.Dest("sub"), "y"), New Byte(4) {})
            Assert.Equal(15L, GetFolderSize(New DirectoryInfo(w.Dest(""))))
            Assert.Equal(10L, GetFolderSize(New DirectoryInfo(w.Dest("")), False))
        End Using
    End Sub

    <Theory>
    <InlineData(True, "Done", "3 files")>
    <InlineData(False, "", "3 files")>
    Public Sub MailTextSplitsSubjectFromBodyAtFirstLineBreak(ByVal withSubject As Boolean, ByVal subject As String, ByVal body As String)
        ' With a first line, the text is "Done", a line break and "3 files", which gives subject
        ' Done and body 3 files; without a line break the subject is empty and all the text is the
        ' body.
        Dim text As String = If(withSubject, "Done" & Environment.NewLine, "") & "3 files"
        Dim s As String = Nothing, b As String = Nothing
        GetMailResourceParts(text, s, b)
        Assert.Equal(subject, s)
        Assert.Equal(body, b)
    End Sub

End Class

''' <summary>The cases that need the SMTP receiver on port 25 run one after another in this class.</summary>
Public Class MailTests

    ''' <summary>
    ''' The bare --sendMailOnCompletion mails on either outcome, "error" limits it to failures and
    ''' "success" to successes, and the unreadable size 12X makes the job fail. After zipping, dst
    ''' holds roughly 300,000 bytes of archive from b.bin's random data, which is more than 1K but
    ''' less than 1M.
    ''' </summary>
    <Theory>
    <InlineData("--sendMailOnCompletion", "Subject: AutoZIP: job completed successfully")>
    <InlineData("--sendMailOnCompletion error", Nothing)>
    <InlineData("--sendMailOnCompletion --sendMailOnDestSize 12X", "Subject: AutoZIP: job failed")>
    <InlineData("--sendMailOnCompletion success --sendMailOnDestSize 12X", Nothing)>
    <InlineData("--sendMailOnDestSize 1K", "Subject: AutoZIP: destination folder size exceeded")>
    <InlineData("--sendMailOnDestSize 1M", Nothing)>
    Public Sub MailIsSentOnlyWhenItsConditionHolds(ByVal args As String, ByVal subject As String)
        ' The receiver is listening before the program runs, since it is created in the same Using
        ' ahead of Run.
        Using w As New CliWorkFolder, smtp As New SmtpListener
            w.Run("-s src -d dst --smtp a@x.example,b@y.example,localhost " & args)
            If subject Is Nothing Then
                Assert.Empty(smtp.Messages)
            Else
                Assert.Contains(subject, Assert.Single(smtp.Messages))
                ' The second --smtp item appears in the received message text.
                Assert.Contains("b@y.example", smtp.Messages(0))
            End If
        End Using
    End Sub

End Class
