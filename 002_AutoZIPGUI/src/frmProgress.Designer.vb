Partial Public Class frmProgress
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblMessaggio As System.Windows.Forms.Label
    Friend WithEvents PB As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdAnnulla As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.Container

    Friend WithEvents cmdMinimize As System.Windows.Forms.Button

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Forms Designer
    'It can be modified using the Windows Forms Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmProgress))
        Me.lblMessaggio = New System.Windows.Forms.Label()
        Me.cmdAnnulla = New System.Windows.Forms.Button()
        Me.PB = New System.Windows.Forms.ProgressBar()
        Me.cmdMinimize = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblMessaggio
        '
        Me.lblMessaggio.BackColor = System.Drawing.SystemColors.Info
        Me.lblMessaggio.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMessaggio.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblMessaggio.Location = New System.Drawing.Point(0, 0)
        Me.lblMessaggio.Name = "lblMessaggio"
        Me.lblMessaggio.Size = New System.Drawing.Size(298, 48)
        Me.lblMessaggio.TabIndex = 1
        Me.lblMessaggio.Text = "Messaggio di attesa"
        Me.lblMessaggio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdAnnulla
        '
        Me.cmdAnnulla.Location = New System.Drawing.Point(184, 88)
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.Size = New System.Drawing.Size(104, 32)
        Me.cmdAnnulla.TabIndex = 3
        Me.cmdAnnulla.Text = "Cancel"
        '
        'PB
        '
        Me.PB.Location = New System.Drawing.Point(8, 56)
        Me.PB.Name = "PB"
        Me.PB.Size = New System.Drawing.Size(280, 23)
        Me.PB.Step = 1
        Me.PB.TabIndex = 2
        '
        'cmdMinimize
        '
        Me.cmdMinimize.Location = New System.Drawing.Point(8, 88)
        Me.cmdMinimize.Name = "cmdMinimize"
        Me.cmdMinimize.Size = New System.Drawing.Size(104, 32)
        Me.cmdMinimize.TabIndex = 3
        Me.cmdMinimize.Text = "Minimize"
        '
        'frmProgress
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(298, 130)
        Me.ControlBox = False
        Me.Controls.Add(Me.PB)
        Me.Controls.Add(Me.lblMessaggio)
        Me.Controls.Add(Me.cmdAnnulla)
        Me.Controls.Add(Me.cmdMinimize)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmProgress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
End Class
