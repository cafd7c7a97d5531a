Partial Public Class AboutBox
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblNameAndVersion As System.Windows.Forms.Label
    Friend WithEvents lblWWW As System.Windows.Forms.Label
    Friend WithEvents lblSupport As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Forms Designer
    'It can be modified using the Windows Forms Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblNameAndVersion = New System.Windows.Forms.Label()
        Me.lblWWW = New System.Windows.Forms.Label()
        Me.lblSupport = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblNameAndVersion
        '
        Me.lblNameAndVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblNameAndVersion.Location = New System.Drawing.Point(8, 8)
        Me.lblNameAndVersion.Name = "lblNameAndVersion"
        Me.lblNameAndVersion.Size = New System.Drawing.Size(282, 24)
        Me.lblNameAndVersion.TabIndex = 0
        Me.lblNameAndVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblWWW
        '
        Me.lblWWW.Location = New System.Drawing.Point(8, 40)
        Me.lblWWW.Name = "lblWWW"
        Me.lblWWW.Size = New System.Drawing.Size(282, 20)
        Me.lblWWW.TabIndex = 1
        Me.lblWWW.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSupport
        '
        Me.lblSupport.Location = New System.Drawing.Point(8, 64)
        Me.lblSupport.Name = "lblSupport"
        Me.lblSupport.Size = New System.Drawing.Size(282, 20)
        Me.lblSupport.TabIndex = 2
        Me.lblSupport.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(97, 96)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(104, 32)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        '
        'AboutBox
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(298, 138)
        Me.Controls.Add(Me.lblNameAndVersion)
        Me.Controls.Add(Me.lblWWW)
        Me.Controls.Add(Me.lblSupport)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutBox"
        Me.Text = "Info"
        Me.ResumeLayout(False)

    End Sub
End Class
