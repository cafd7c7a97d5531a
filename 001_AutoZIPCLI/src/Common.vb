''' <summary>
''' Holds the process-wide state that the rest of the code shares (settings, log, a case-insensitive
''' parser of this run's arguments and one compressor) along with the helpers the job uses.
''' CreateZIPFromSingleFile removes an existing target when allowed, then compresses through the
''' shared compressor so its events reach any subscribed handlers. It then copies the source file's
''' timestamps onto the archive. GetEmbeddedResource loads a text template from the assembly and
''' fills in its placeholders, and GetMailResourceParts splits such text into a subject line and a
''' body.
''' </summary>
Module Common
    Public Const kWWW As String = "http://www.tools.example"
    Public Const kSupportEMail As String = "support@tools.example"
    Public Const kSupportEMailName As String = "GalroVia"

    Public CFG As New My.MySettings
    Public LOG As New LogManager
    Public cmdLine As New CommandLineParser(True)
    Public cancelRequested As Boolean = False
    Public compressor As New ZIPFileCreator

    ''' <summary>
    ''' Sums file lengths in bytes, adding the subfolders first when recursion is on.
    ''' </summary>
    Public Function GetFolderSize(ByVal path As IO.DirectoryInfo, Optional ByVal recursive As Boolean = True) As Long
        Dim ret As Long

        If recursive Then
            For Each d In path.GetDirectories()
                ret += GetFolderSize(d, recursive)
            Next
        End If

        For Each f In path.GetFiles()
            ret += f.Length
        Next

        Return ret
    End Function


    Public Function GetNameAndVersion() As String
        Return "AutoZIP (v." & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString(2) & ")"
    End Function


    Public Function CreateZIPFromSingleFile(ByVal srcFileName As String, ByVal destFilename As String, ByVal overwrite As Boolean) As Boolean
        ' With overwrite off, an existing target makes the call fail without touching that file.
        If IO.File.Exists(destFilename) Then
            If overwrite Then
                IO.File.Delete(destFilename)
            Else
                Return False
            End If
        End If

        If Not compressor.CreateZipFile(srcFileName, destFilename) Then
            Return False
        End If

        ' A failure to copy the timestamps is ignored, and the archive still counts as created.
        CloneFileDateTime(srcFileName, destFilename)

        Return True
    End Function


    Private Function CloneFileDateTime(ByVal srcFilename As String, ByVal destFilename As String) As Boolean
        Try
            IO.File.SetCreationTime(destFilename, IO.File.GetCreationTime(srcFilename))
            IO.File.SetLastAccessTime(destFilename, IO.File.GetLastAccessTime(srcFilename))
            IO.File.SetLastWriteTime(destFilename, IO.File.GetLastWriteTime(srcFilename))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetEmbeddedResource(ByVal name As String, ByVal ParamArray format() As Object) As String
        Dim fr As IO.StreamReader = Nothing

        Try
            ' Resource names get the prefix "AutoZIP_CLI.". A missing resource or a bad format
            ' string is reported and yields an empty string.
            fr = New IO.StreamReader(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("AutoZIP_CLI." & name))
            Return String.Format(fr.ReadToEnd, format)
        Catch ex As Exception
            ErrorMessage(ex)
            Return String.Empty
        Finally
            If Not fr Is Nothing Then fr.Close()
        End Try

    End Function

    Public Sub GetMailResourceParts(ByVal text As String, ByRef subject As String, ByRef body As String)
        ' Text without a line break becomes the whole body with an empty subject.
        Dim pos As Integer = text.IndexOf(Environment.NewLine)
        If pos < 0 Then
            subject = String.Empty
            body = text
        Else
            subject = text.Substring(0, pos)
            body = text.Substring(pos + Environment.NewLine.Length)
        End If
    End Sub


End Module
