Option Strict On
Option Explicit On 

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents txtPattern As System.Windows.Forms.TextBox
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Public WithEvents cmdSelectAll As System.Windows.Forms.Button
    Public WithEvents cmdSelectNone As System.Windows.Forms.Button
    Public WithEvents cmdGO As System.Windows.Forms.Button
    Public WithEvents _Label1_0 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblSrcPath As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblDestPath As System.Windows.Forms.Label
    Friend WithEvents lstFiles As System.Windows.Forms.CheckedListBox
    Public WithEvents cmdRefresh As System.Windows.Forms.Button
    Public WithEvents cmdSameAsSrc As System.Windows.Forms.Button
    Friend WithEvents chkDeleteSourceFiles As System.Windows.Forms.CheckBox
    Public WithEvents cmdInfo As System.Windows.Forms.Button
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtPattern = New System.Windows.Forms.TextBox
        Me.cmdClose = New System.Windows.Forms.Button
        Me.lblSrcPath = New System.Windows.Forms.Label
        Me.cmdSelectAll = New System.Windows.Forms.Button
        Me.cmdSelectNone = New System.Windows.Forms.Button
        Me.cmdGO = New System.Windows.Forms.Button
        Me._Label1_0 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lstFiles = New System.Windows.Forms.CheckedListBox
        Me.cmdRefresh = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.lblDestPath = New System.Windows.Forms.Label
        Me.cmdSameAsSrc = New System.Windows.Forms.Button
        Me.chkDeleteSourceFiles = New System.Windows.Forms.CheckBox
        Me.cmdInfo = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtPattern
        '
        Me.txtPattern.AcceptsReturn = True
        Me.txtPattern.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPattern.BackColor = System.Drawing.SystemColors.Window
        Me.txtPattern.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPattern.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPattern.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPattern.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPattern.Location = New System.Drawing.Point(357, 28)
        Me.txtPattern.MaxLength = 0
        Me.txtPattern.Name = "txtPattern"
        Me.txtPattern.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPattern.Size = New System.Drawing.Size(77, 27)
        Me.txtPattern.TabIndex = 3
        Me.txtPattern.Text = "*.*"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(367, 360)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(96, 37)
        Me.cmdClose.TabIndex = 11
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'lblSrcPath
        '
        Me.lblSrcPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSrcPath.BackColor = System.Drawing.SystemColors.Window
        Me.lblSrcPath.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblSrcPath.Location = New System.Drawing.Point(19, 28)
        Me.lblSrcPath.Name = "lblSrcPath"
        Me.lblSrcPath.Size = New System.Drawing.Size(281, 26)
        Me.lblSrcPath.TabIndex = 1
        Me.lblSrcPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSelectAll
        '
        Me.cmdSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectAll.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSelectAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdSelectAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSelectAll.Location = New System.Drawing.Point(376, 185)
        Me.cmdSelectAll.Name = "cmdSelectAll"
        Me.cmdSelectAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSelectAll.Size = New System.Drawing.Size(58, 28)
        Me.cmdSelectAll.TabIndex = 7
        Me.cmdSelectAll.Text = "All"
        Me.cmdSelectAll.UseVisualStyleBackColor = False
        '
        'cmdSelectNone
        '
        Me.cmdSelectNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSelectNone.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSelectNone.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSelectNone.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdSelectNone.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSelectNone.Location = New System.Drawing.Point(309, 185)
        Me.cmdSelectNone.Name = "cmdSelectNone"
        Me.cmdSelectNone.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSelectNone.Size = New System.Drawing.Size(58, 28)
        Me.cmdSelectNone.TabIndex = 6
        Me.cmdSelectNone.Text = "None"
        Me.cmdSelectNone.UseVisualStyleBackColor = False
        '
        'cmdGO
        '
        Me.cmdGO.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdGO.BackColor = System.Drawing.SystemColors.Control
        Me.cmdGO.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdGO.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdGO.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdGO.Location = New System.Drawing.Point(261, 360)
        Me.cmdGO.Name = "cmdGO"
        Me.cmdGO.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdGO.Size = New System.Drawing.Size(96, 37)
        Me.cmdGO.TabIndex = 10
        Me.cmdGO.Text = "Create ZIPs"
        Me.cmdGO.UseVisualStyleBackColor = False
        '
        '_Label1_0
        '
        Me._Label1_0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._Label1_0.BackColor = System.Drawing.SystemColors.Control
        Me._Label1_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._Label1_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._Label1_0.Location = New System.Drawing.Point(309, 28)
        Me._Label1_0.Name = "_Label1_0"
        Me._Label1_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._Label1_0.Size = New System.Drawing.Size(48, 27)
        Me._Label1_0.TabIndex = 2
        Me._Label1_0.Text = "Filter:"
        Me._Label1_0.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblSrcPath)
        Me.GroupBox1.Controls.Add(Me.txtPattern)
        Me.GroupBox1.Controls.Add(Me._Label1_0)
        Me.GroupBox1.Controls.Add(Me.lstFiles)
        Me.GroupBox1.Controls.Add(Me.cmdSelectAll)
        Me.GroupBox1.Controls.Add(Me.cmdSelectNone)
        Me.GroupBox1.Controls.Add(Me.cmdRefresh)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(453, 222)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Source files"
        '
        'lstFiles
        '
        Me.lstFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFiles.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstFiles.CheckOnClick = True
        Me.lstFiles.IntegralHeight = False
        Me.lstFiles.Location = New System.Drawing.Point(19, 65)
        Me.lstFiles.Name = "lstFiles"
        Me.lstFiles.Size = New System.Drawing.Size(415, 111)
        Me.lstFiles.TabIndex = 0
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdRefresh.BackColor = System.Drawing.SystemColors.Control
        Me.cmdRefresh.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdRefresh.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdRefresh.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdRefresh.Location = New System.Drawing.Point(19, 185)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdRefresh.Size = New System.Drawing.Size(87, 28)
        Me.cmdRefresh.TabIndex = 5
        Me.cmdRefresh.Text = "Refresh"
        Me.cmdRefresh.UseVisualStyleBackColor = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.lblDestPath)
        Me.GroupBox2.Controls.Add(Me.cmdSameAsSrc)
        Me.GroupBox2.Location = New System.Drawing.Point(10, 240)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(453, 102)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Destination folder"
        '
        'lblDestPath
        '
        Me.lblDestPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDestPath.BackColor = System.Drawing.SystemColors.Window
        Me.lblDestPath.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblDestPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblDestPath.Location = New System.Drawing.Point(19, 28)
        Me.lblDestPath.Name = "lblDestPath"
        Me.lblDestPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDestPath.Size = New System.Drawing.Size(415, 26)
        Me.lblDestPath.TabIndex = 9
        Me.lblDestPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdSameAsSrc
        '
        Me.cmdSameAsSrc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSameAsSrc.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSameAsSrc.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSameAsSrc.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdSameAsSrc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSameAsSrc.Location = New System.Drawing.Point(319, 65)
        Me.cmdSameAsSrc.Name = "cmdSameAsSrc"
        Me.cmdSameAsSrc.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSameAsSrc.Size = New System.Drawing.Size(115, 27)
        Me.cmdSameAsSrc.TabIndex = 7
        Me.cmdSameAsSrc.Text = "Same as source"
        Me.cmdSameAsSrc.UseVisualStyleBackColor = False
        '
        'chkDeleteSourceFiles
        '
        Me.chkDeleteSourceFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkDeleteSourceFiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkDeleteSourceFiles.Location = New System.Drawing.Point(10, 360)
        Me.chkDeleteSourceFiles.Name = "chkDeleteSourceFiles"
        Me.chkDeleteSourceFiles.Size = New System.Drawing.Size(172, 37)
        Me.chkDeleteSourceFiles.TabIndex = 12
        Me.chkDeleteSourceFiles.Text = "Delete source files after compression"
        '
        'cmdInfo
        '
        Me.cmdInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdInfo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdInfo.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdInfo.Location = New System.Drawing.Point(184, 360)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdInfo.Size = New System.Drawing.Size(68, 37)
        Me.cmdInfo.TabIndex = 10
        Me.cmdInfo.Text = "Info"
        Me.cmdInfo.UseVisualStyleBackColor = False
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(472, 403)
        Me.Controls.Add(Me.chkDeleteSourceFiles)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdGO)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.cmdInfo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.MinimumSize = New System.Drawing.Size(480, 443)
        Me.Name = "frmMain"
        Me.Text = "AutoZIP"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
