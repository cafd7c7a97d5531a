''' <summary>
''' Drives one compression job from the command line: it reads the switches into the shared
''' settings, compresses each matching source file into its own .zip in the destination folder, and
''' can send report mails. The constructor must run before Run, because it attaches the console
''' handlers to the shared compressor's events. Run first calls LoadCommandLineParameters, then
''' feeds each file to CreateZIPFromSingleFile, then checks the destination size. Errors and
''' warnings collect in the shared log, which SendCompletionMessage reads at the end to choose
''' between the success and failure mail. Every mail goes through SendMailMessage, which splits a
''' formatted embedded template into subject and body.
''' </summary>
Public Class CLI

    Public Sub New()
        AddHandler compressor.CompressionStart, AddressOf CompressionStart
        AddHandler compressor.CompressionProgress, AddressOf CompressionProgress
        AddHandler compressor.CompressionCompleted, AddressOf CompressionCompleted
    End Sub

    Public Sub Run()

        ' The outer Try is there for its Finally, which runs after every Exit Try and every caught
        ' exception, including the help and parse-failure paths.
        Try
            Try
                If cmdLine.IsSwitchPresent("-?", "-h", "--help") Then
                    ShowUsage()
                    Exit Try
                End If

                If Not LoadCommandLineParameters() Then
                    Exit Try
                End If

                Dim srcDir As New IO.DirectoryInfo(CFG.SrcPath)

                ' For a single-file source the pattern is that file's name, so the loop normally
                ' sees just that one file.
                For Each fi In srcDir.GetFiles(CFG.SrcPattern)
                    ' Existing .zip files are skipped, so archives written into the source folder
                    ' (the default destination) are not zipped again on a later run.
                    If fi.Extension.ToLower <> ".zip" Then
                        ' The extension is appended rather than replaced, so "report.txt" becomes
                        ' "report.txt.zip".
                        Dim dname As String = IO.Path.Combine(CFG.DestPath, fi.Name & ".zip")
                        ' An existing archive is overwritten. The first failed file ends the whole
                        ' loop, and files handled before it stay zipped and, with --deleteSources,
                        ' already deleted.
                        If Not CreateZIPFromSingleFile(fi.FullName, dname, True) Then
                            Exit Try
                        End If

                        ' A source is deleted only after its archive has been written.
                        If CFG.DeleteSourceFiles Then
                            fi.Delete()
                        End If
                    End If
                Next

                LOG.Log("Job completed.")

                ' A negative threshold turns the size check off. The measured size counts every
                ' file in the destination folder and its subfolders, not just this run's archives.
                If CFG.SendMailOnDestSize >= 0 Then
                    Dim curSize As Long = GetFolderSize(New System.IO.DirectoryInfo(CFG.DestPath), True)
                    If curSize > CFG.SendMailOnDestSize Then
                        SendDestSizeMessage(curSize)
                    End If
                End If

            Catch ex As Exception
                ErrorMessage(ex)
            End Try
        Finally
            ' An empty setting means no completion mail. SendCompletionMessage chooses among the
            ' "always", "success" and "error" modes.
            If CFG.SendMailOnCompletion.Length > 0 Then
                SendCompletionMessage()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills CFG from the switches and returns True only when every given switch is valid and both
    ''' folders exist. Each failure logs one error and returns False. An unexpected exception is
    ''' reported, and the function then ends without a Return, which yields False.
    ''' </summary>
    Private Function LoadCommandLineParameters() As Boolean
        Try
            Dim s As String

            ' A switch given without a value comes back as an empty string, so it reaches the same
            ' error as a missing -s.
            If cmdLine.IsSwitchPresent("-s", "--src") Then
                s = cmdLine.GetSwitchValue(New String() {"-s", "--src"})
                If s.Length > 0 Then
                    If System.IO.Directory.Exists(s) Then
                        ' A directory
                        CFG.SrcPattern = "*.*"
                        CFG.SrcPath = s
                    Else
                        ' A single file
                        CFG.SrcPattern = IO.Path.GetFileName(s)
                        ' Cuts the file name off the given path, e.g. "C:\data\a.txt" leaves
                        ' "C:\data\", and a bare name such as "a.txt" leaves the working folder.
                        CFG.SrcPath = IO.Path.GetFullPath(IO.Path.Combine(".", s.Substring(0, s.Length - CFG.SrcPattern.Length)))
                    End If

                    ' Both paths are made to end with a separator so that later checks and
                    ' combines treat them as folders.
                    If Not CFG.SrcPath.EndsWith(IO.Path.DirectorySeparatorChar) Then
                        CFG.SrcPath &= IO.Path.DirectorySeparatorChar
                    End If

                    If Not System.IO.Directory.Exists(CFG.SrcPath) Then
                        LOG.LogError("Can't open source path: {0}", CFG.SrcPath)
                        Return False
                    End If
                Else
                    LOG.LogError("Must specify source folder or file using -s parameter.")
                    Return False
                End If
            Else
                LOG.LogError("Must specify source folder or file using -s parameter.")
                Return False
            End If

            ' Without a usable -d value the archives are written next to the sources.
            If cmdLine.IsSwitchPresent("-d", "--dest") Then
                s = cmdLine.GetSwitchValue(New String() {"-d", "--dest"})
                If s.Length > 0 Then
                    CFG.DestPath = IO.Path.GetFullPath(s)
                Else
                    CFG.DestPath = CFG.SrcPath
                End If
            Else
                CFG.DestPath = CFG.SrcPath
            End If

            If Not CFG.DestPath.EndsWith(IO.Path.DirectorySeparatorChar) Then
                CFG.DestPath &= IO.Path.DirectorySeparatorChar
            End If

            If Not System.IO.Directory.Exists(CFG.DestPath) Then
                LOG.LogError("Can't open destination path: {0}", CFG.DestPath)
                Return False
            End If

            CFG.DeleteSourceFiles = cmdLine.IsSwitchPresent("--deleteSources")

            If cmdLine.IsSwitchPresent("--smtp") Then
                ' Fields are comma separated in the order sender, destination, host, then optional
                ' username and password. Empty fields are dropped before counting, so
                ' "a@x,b@y,mailhost" sets three fields and leaves username and password as they
                ' were.
                Dim ss() As String = cmdLine.GetSwitchValue("--smtp", "", False).Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                With CFG.SMTP
                    Select Case ss.Length
                        Case 3
                            .Sender = ss(0)
                            .Destination = ss(1)
                            .Host = ss(2)
                        Case 4
                            .Sender = ss(0)
                            .Destination = ss(1)
                            .Host = ss(2)
                            .Username = ss(3)
                        Case 5
                            .Sender = ss(0)
                            .Destination = ss(1)
                            .Host = ss(2)
                            .Username = ss(3)
                            .Password = ss(4)
                        Case Else
                            LOG.LogError("Wrong count of --smtp parameter arguments.")
                            Return False
                    End Select
                End With
            End If

            If cmdLine.IsSwitchPresent("--sendMailOnCompletion") Then
                ' A bare --sendMailOnCompletion means "always", and the value is lowercased before
                ' it is checked.
                s = cmdLine.GetSwitchValue("--sendMailOnCompletion", "always").ToLower
                Select Case s
                    Case "always", "success", "error"
                        CFG.SendMailOnCompletion = s
                    Case Else
                        LOG.LogError("Syntax error for parameter --sendMailOnCompletion.")
                        Return False
                End Select
            End If

            If cmdLine.IsSwitchPresent("--sendMailOnDestSize") Then
                ' The number is a byte count, optionally scaled by a K, M or G suffix in either
                ' case; "10m" gives 10 * 1024 * 1024 = 10485760.
                s = cmdLine.GetSwitchValue("--sendMailOnDestSize", "").ToUpper
                Dim m As Text.RegularExpressions.Match = _
                    Text.RegularExpressions.Regex.Match(s, "(?<value>\d+)(?<suffix>[K|M|G]?)$", _
                    Text.RegularExpressions.RegexOptions.ExplicitCapture)
                If m.Success Then
                    CFG.SendMailOnDestSize = CLng(m.Groups("value").Value)
                    Select Case m.Groups("suffix").Value
                        Case "K" : CFG.SendMailOnDestSize *= 1024
                        Case "M" : CFG.SendMailOnDestSize *= 1024 * 1024
                        Case "G" : CFG.SendMailOnDestSize *= 1024 * 1024 * 1024
                    End Select
                Else
                    LOG.LogError("Syntax error on --sendMailOnDestSize parameter.")
                    Return False
                End If
            End If

            Return True
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Function


    Public Sub ShowUsage()
        ' The program name and version are passed as format argument 0 of the usage template.
        Dim s As String = GetEmbeddedResource("usage.txt", GetNameAndVersion)
        LOG.Log(s)
    End Sub

#Region "Events"

    Private Sub CompressionStart(ByVal filename As String, ByVal totalSize As Long)
        LOG.Log("{0}", filename)
    End Sub

    ''' <summary>
    ''' Writes the percentage followed by a carriage return so the next update overwrites the same
    ''' console line. 512 of 2048 bytes prints "25%", and a zero total prints "100%".
    ''' </summary>
    Private Sub CompressionProgress(ByVal currentSourceFile As String, ByVal size As Long, ByVal totalSize As Long)
        If totalSize = 0 Then
            Console.Write("100%")
        Else
            Console.Write((size / totalSize).ToString("0%"))
        End If
        Console.Write(ControlChars.Cr)
    End Sub


    Private Sub CompressionCompleted(ByVal filename As String)

    End Sub
#End Region

    Public Sub SendDestSizeMessage(ByVal curSize As Long)
        ' Template placeholders 0 to 2 receive the destination path, the measured size in bytes
        ' and the configured threshold.
        Dim s As String = GetEmbeddedResource("destSize.txt", CFG.DestPath, curSize, CFG.SendMailOnDestSize)
        SendMailMessage(s)
        LOG.Log("--sendMailOnDestSize parameter set, mail sent to {0}", CFG.SMTP.Destination)
    End Sub

    Public Sub SendCompletionMessage()
        Dim content As String = String.Empty

        ' A single logged warning is enough to make the run count as a failure.
        Dim success As Boolean = LOG.GetAllErrors.Length = 0 AndAlso LOG.GetAllWarnings.Length = 0

        ' AndAlso binds tighter than OrElse, so the mail is skipped for a success in "error" mode
        ' or a failure in "success" mode, and "always" sends in both cases.
        If success AndAlso CFG.SendMailOnCompletion = "error" OrElse _
             (Not success AndAlso (CFG.SendMailOnCompletion = "success")) Then
            Exit Sub
        End If


        Dim s As String
        If success Then
            s = "completedSuccess.txt"
        Else
            s = "completedFailed.txt"
        End If

        ' The source is shown as folder plus pattern, for example "C:\data\*.*".
        content = GetEmbeddedResource(s, IO.Path.Combine(CFG.SrcPath, CFG.SrcPattern), CFG.DestPath, _
            LOG.GetAllWarnings, LOG.GetAllErrors)
        SendMailMessage(content)
        LOG.Log("--sendMailOnCompletion parameter set, mail sent to {0}", CFG.SMTP.Destination)
    End Sub


    ''' <summary>
    ''' The first line of the formatted template becomes the subject and the rest becomes the body.
    ''' Sending uses the server fields in CFG.SMTP, which --smtp can set.
    ''' </summary>
    Public Sub SendMailMessage(ByVal msg As String)
        Dim subject As String = String.Empty
        Dim body As String = String.Empty

        GetMailResourceParts(msg, subject, body)
        CFG.SMTP.SendMail(subject, body)

    End Sub

End Class
