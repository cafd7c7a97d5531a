' Lets the user pick a source folder and a file pattern, tick files in a list, and compress each
' ticked non-ZIP file into its own ZIP in a destination folder, optionally deleting the source.
' The folders and the pattern are stored as per-user settings; loading them sets the controls,
' whose TextChanged handlers reload the file list and save the settings again. While GO runs, the
' main form is hidden and a shared progress form is shown. The compressor's start and progress
' events update that form.
Option Strict On
Option Explicit On 

Imports System.IO
Imports System.Runtime.InteropServices.Marshal

Partial Friend Class frmMain
    ''' <summary>
    ''' One progress form is created with the main form and reused by every run. GO shows it and the
    ''' Finally block hides it.
    ''' </summary>
    Private progress As New frmProgress

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Try
            InitializeComponent()
        Catch se As Security.SecurityException
            ' The error is only reported, so the constructor still returns and the form is used as
            ' far as InitializeComponent got.
            MsgBox("Errore di protezione." & vbCrLf & "Il programma non può essere eseguito da una connessione " & _
                    "di rete." & vbCrLf & "Modificare le opzioni di sicurezza del Framework.NET oppure " & _
                    "eseguire il programma da un disco locale." & vbCrLf & vbCrLf & "Messaggio di errore: " & _
                    se.Message, MsgBoxStyle.Critical)
        Catch ex As Exception
            MsgBox("Errore :" & vbCrLf & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' While True, SaveSettings does nothing. LoadSettings changes path and pattern text, and the
    ''' TextChanged handlers call SaveSettings, which would otherwise write back the values just
    ''' read.
    ''' </summary>
    Dim NoSaveSetting As Boolean

    Private Sub Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Any failure in loading settings or wiring events is skipped silently, so the form still
        ' opens.
        On Error Resume Next

        'evita di ri-salvare il settaggio dopo il caricamento
        NoSaveSetting = True
        LoadSettings()
        NoSaveSetting = False

        AddHandler compressor.CompressionStart, AddressOf Me.CompressionStart
        AddHandler compressor.CompressionProgress, AddressOf Me.CompressionProgress
        AddHandler compressor.CompressionCompleted, AddressOf CompressionCompleted

        Text = GetNameAndVersion()
    End Sub
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' The settings store a trailing separator and GO builds ZIP paths from the folder text, so
    ''' both paths are normalised, e.g. "D:\Backup" becomes "D:\Backup\". The change fires
    ''' TextChanged again.
    ''' </summary>
    Private Sub CheckPaths()
        'aggiunge la barra finale, se mancante
        If Not lblSrcPath.Text.EndsWith(Path.DirectorySeparatorChar) Then lblSrcPath.Text &= Path.DirectorySeparatorChar
        If Not lblDestPath.Text.EndsWith(Path.DirectorySeparatorChar) Then lblDestPath.Text &= Path.DirectorySeparatorChar
    End Sub
    Private Sub GO(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdGO.Click
        Try
            Dim sourceDir, destDir As String

            CheckPaths()
            sourceDir = lblSrcPath.Text
            destDir = lblDestPath.Text
            If Not Directory.Exists(destDir) Then
                MsgBox("Destination folder does not exist or is not available.", MsgBoxStyle.Critical)
                Exit Sub
            End If

            ' Reset before the loop because the compression callbacks can set it during a run.
            cancelRequested = False
            progress.Text = "Progress..."
            progress.Owner = Me
            progress.Show()
            'disabled for progress dialog
            Me.Hide()


            'MAIN loop
            For i As Integer = 0 To lstFiles.Items.Count - 1
                If lstFiles.GetItemChecked(i) Then
                    ' Scrolls the list so the file being compressed is visible behind the progress
                    ' form.
                    lstFiles.TopIndex = i

                    Dim file As FileInfo
                    file = DirectCast(lstFiles.Items(i), FileInfo)

                    ' Existing ZIPs are skipped and stay checked.
                    If file.Extension.ToLower <> ".zip" Then
                        'crea ZIP!

                        'nome del file di ZIP
                        Dim zipfile As String
                        ' The full file name is kept, so "db.BAK" becomes "db.BAK.zip" in the
                        ' destination folder.
                        zipfile = Path.Combine(lblDestPath.Text, file.Name & ".zip")

                        If Not CreateZIPFromSingleFile(file.FullName, zipfile, True) Then
                            ' Stops the whole run on the first failed file. The Finally block
                            ' still shows the main form again and hides the progress form.
                            Exit Sub
                        End If

                        If chkDeleteSourceFiles.Checked Then
                            file.Delete()
                        End If

                        ' Unchecking marks the file as done, so a repeated run after a cancel or
                        ' failure skips it.
                        lstFiles.SetItemChecked(i, False)
                    End If

                    ' Cancellation is only checked after a checked file has been handled, so the
                    ' current file always finishes first.
                    If cancelRequested Then Exit For

                End If

            Next

        Catch ex As Exception
            ' The form is restored before the error box, so the message is not shown while the
            ' main form is hidden. Finally repeats these steps harmlessly.
            Me.Show()
            progress.Hide()
            'disabled for progress dialog
            Me.Enabled = True
            ErrorMessage(ex)
        Finally
            'both for error or normal behaviour
            Me.Show()
            progress.Hide()
            'disabled for progress dialog
            Me.Enabled = True
            Me.BringToFront()
        End Try
    End Sub
    Private Sub LoadSettings()
        ' The key uses the assembly name, and the defaults apply on first run. Setting the source
        ' text already reloads the file list, before the pattern is read.
        lblSrcPath.Text = GetSetting(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, "General", "LastSrcPath", "c:\")
        lblDestPath.Text = GetSetting(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, "General", "LastDestPath", "c:\")
        txtPattern.Text = GetSetting(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, "General", "LastPattern", "*.BAK")
        CheckPaths()
    End Sub
    Private Sub SaveSettings()
        If NoSaveSetting Then Exit Sub
        SaveSetting(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, "General", "LastSrcPath", lblSrcPath.Text)
        SaveSetting(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, "General", "LastDestPath", lblDestPath.Text)
        SaveSetting(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, "General", "LastPattern", txtPattern.Text)
    End Sub

    Private Sub Form1_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        SaveSettings()
    End Sub

    Private Sub PathsChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblSrcPath.TextChanged, lblDestPath.TextChanged
        SaveSettings()
    End Sub

    Private Sub cmdSameAsSrc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSameAsSrc.Click
        lblDestPath.Text = lblSrcPath.Text
    End Sub

    ''' <summary>
    ''' Handles clicks on either path label. The dialog opens at that label's current path, and a
    ''' cancel leaves it unchanged.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSrcPath.Click, lblDestPath.Click
        Using dlg As New FolderBrowserDialog

            dlg.Description = "Select folder..."
            If sender Is lblSrcPath Then
                dlg.SelectedPath = lblSrcPath.Text
            Else
                dlg.SelectedPath = lblDestPath.Text
            End If

            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

            If sender Is lblSrcPath Then
                ' The selected path has no trailing separator. CheckPaths adds it before compression.
                lblSrcPath.Text = dlg.SelectedPath
            Else
                lblDestPath.Text = dlg.SelectedPath
            End If
        End Using
    End Sub

    Private Sub lblSrcPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSrcPath.TextChanged
        LoadFiles()
    End Sub

    Private Sub txtPattern_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPattern.TextChanged
        LoadFiles()
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        LoadFiles()
    End Sub

    ''' <summary>
    ''' Rebuilt on every source, pattern or refresh change, so all checks are reset. A missing
    ''' folder leaves the list empty.
    ''' </summary>
    Private Sub LoadFiles()
        lstFiles.Items.Clear()
        If Directory.Exists(lblSrcPath.Text) Then
            lstFiles.Items.AddRange(New DirectoryInfo(lblSrcPath.Text).GetFiles(txtPattern.Text))
        End If

        'select all
        cmdSelectAll.PerformClick()
    End Sub

    Private Sub cmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectAll.Click
        Dim i As Integer

        For i = 0 To lstFiles.Items.Count - 1
            lstFiles.SetItemChecked(i, True)
        Next i
    End Sub

    Private Sub cmdSelectNone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectNone.Click
        Dim i As Integer

        For i = 0 To lstFiles.Items.Count - 1
            lstFiles.SetItemChecked(i, False)
        Next i
    End Sub

    Private Sub CompressionStart(ByVal filename As String, ByVal totalSize As Long)
        progress.lblMessaggio.Text = filename
        ' Sizes past Integer.MaxValue are scaled down by a whole factor, the same for the value.
        progress.MaxValue = CInt(totalSize \ (totalSize \ Integer.MaxValue + 1))
        progress.Value = 0
    End Sub
    Private Sub CompressionProgress(ByVal currentSourceFile As String, ByVal size As Long, ByVal totalSize As Long)
        ' Uses the same divisor as CompressionStart, so with that total, 3,000,000,000 bytes done
        ' shows as 1,000,000,000.
        progress.Value = CInt(size \ (totalSize \ Integer.MaxValue + 1))
    End Sub
    Private Sub CompressionCompleted(ByVal filename As String)
    End Sub

    Private Sub cmdInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInfo.Click
        Dim box As New AboutBox
        box.StartPosition = FormStartPosition.CenterScreen
        box.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
        box.Dispose()
    End Sub
End Class
