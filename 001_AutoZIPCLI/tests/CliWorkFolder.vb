Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' A temp working folder holding src/ (a .txt, a larger binary file and a .zip) and an empty dst/,
''' in which the built AutoZIPCLI.exe is run under mono.
''' </summary>
Public Class CliWorkFolder
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own randomly named folder under the temp path, so tests don't see
    ''' each other's files.
    ''' </summary>
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' Set by Run, so it holds the exit code of the latest run only.
    ''' </summary>
    Public ExitCode As Integer

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Root, "src"))
        Directory.CreateDirectory(Path.Combine(Root, "dst"))
        ' 300,000 bytes (indexes 0 to 299999) from a fixed seed, the same on every run; random
        ' bytes compress poorly, so b.bin's archive stays near that size.
        Dim data(299999) As Byte
        Dim rnd As New Random(1)
        rnd.NextBytes(data)
        File.WriteAllText(Src("a.txt"), "hello")
        File.WriteAllBytes(Src("b.bin"), data)
        ' Plain text, not a real archive; the program does not zip .zip sources, so this file
        ' remains after every run.
        File.WriteAllText(Src("c.zip"), "not zipped again")
        ' Both times have even seconds, which the two-second resolution of zip entry times can
        ' hold exactly.
        File.SetLastWriteTime(Src("a.txt"), New DateTime(2020, 1, 2, 3, 4, 6))
        File.SetLastWriteTime(Src("b.bin"), New DateTime(2021, 5, 6, 7, 8, 10))
    End Sub

    Public Function Src(ByVal name As String) As String
        Return Path.Combine(Root, "src", name)
    End Function

    ''' <summary>
    ''' Dest("") names dst itself, which is how the tests pass it to Directory.GetFiles.
    ''' </summary>
    Public Function Dest(ByVal name As String) As String
        Return Path.Combine(Root, "dst", name)
    End Function

    ''' <summary>Runs the program with the given arguments, split on spaces, and returns its output.</summary>
    Public Function Run(ByVal args As String) As String
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AutoZIPCLI.exe")
        ' The exe path is quoted, but args are passed unchanged, so each space-separated word
        ' becomes one argument and no argument can contain a space.
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & args)
        ' Relative paths such as src, dst and a bare file name resolve against Root.
        psi.WorkingDirectory = Root
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            ' Reading all output before WaitForExit keeps the child from blocking on a full output
            ' pipe.
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ExitCode = p.ExitCode
            Return output
        End Using
    End Function

    Public Shared Function Unzip(ByVal zipName As String, ByVal entryName As String) As Byte()
        Using zip As New ZipFile(zipName), ms As New MemoryStream
            ' Reads the entry named entryName and returns its uncompressed bytes.
            zip.GetInputStream(zip.GetEntry(entryName)).CopyTo(ms)
            Return ms.ToArray()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the whole tree recursively, including src, dst and any archives.
        Directory.Delete(Root, True)
    End Sub
End Class

''' <summary>
''' A minimal SMTP receiver on 127.0.0.1:25 that keeps the text of each message it is handed.
''' </summary>
Public Class SmtpListener
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Only one listener at a time can bind port 25 on loopback, so mail cases must not overlap.
    ''' </summary>
    Private ReadOnly listener As New TcpListener(IPAddress.Loopback, 25)

    ''' <summary>
    ''' Listening starts before the constructor returns, so a program started right after can
    ''' connect, and its connection waits in the queue until Serve accepts it.
    ''' </summary>
    Public Sub New()
        listener.Start()
        Dim worker As New Thread(AddressOf Serve)
        ' A background thread does not keep the test process alive after Dispose.
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>
    ''' Serves one client at a time. It greets with 220, answers each command with 250, collects the
    ''' text after DATA up to a lone ".", and ends the session with 221 once QUIT arrives or the
    ''' stream ends.
    ''' </summary>
    Private Sub Serve()
        Try
            Do
                Using client As TcpClient = listener.AcceptTcpClient()
                    Dim reader As New StreamReader(client.GetStream())
                    Dim writer As New StreamWriter(client.GetStream())
                    ' SMTP replies end in CR LF, and AutoFlush sends each reply at once, so the
                    ' client is not left waiting on a buffered reply.
                    writer.NewLine = vbCrLf
                    writer.AutoFlush = True
                    writer.WriteLine("220 localhost")
                    Dim line As String = reader.ReadLine()
                    Do While line IsNot Nothing AndAlso Not line.ToUpper.StartsWith("QUIT")
                        If line.ToUpper.StartsWith("DATA") Then
                            writer.WriteLine("354 end with .")
                            Dim text As New Text.StringBuilder
                            line = reader.ReadLine()
                            Do While line <> "."
                                text.AppendLine(line)
                                line = reader.ReadLine()
                            Loop
                            ' Locked because the worker thread adds to the list while the test
                            ' thread reads Messages.
                            SyncLock Messages
                                Messages.Add(text.ToString())
                            End SyncLock
                        End If
                        ' After DATA, this 250 accepts the whole message.
                        writer.WriteLine("250 ok")
                        line = reader.ReadLine()
                    Loop
                    writer.WriteLine("221 bye")
                End Using
            Loop
        Catch ex As Exception
            ' The listener was stopped, or a client hung up.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener makes the pending AcceptTcpClient throw, which ends Serve.
        listener.Stop()
    End Sub
End Class
