' Progress window that shows a message label and a progress bar over an owner form. Text is
' redirected to the label, so the percentage goes into the window caption through MyBase.Text.
' Setting Value moves the bar, refreshes that caption and pumps window messages. The cancel button
' sets the shared Common.cancelRequested flag, and the buttons are enabled again each time the
' form becomes visible.
Partial Public Class frmProgress
#Region " Code generato da Progettazione Windows Form "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByRef CallerForm As System.Windows.Forms.Form, ByVal Etichetta As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Owner = CallerForm
        Text = Etichetta
        ' Lets the window paint before the caller resumes its work.
        System.Windows.Forms.Application.DoEvents()

    End Sub
    Public Sub New(ByRef CallerForm As System.Windows.Forms.Form, ByVal Etichetta As String, ByVal MaxValue As Integer, Optional ByVal MinValue As Integer = 0)
        Me.New(CallerForm, Etichetta)
        ' Maximum is set before Minimum.
        Me.MaxValue = MaxValue
        Me.MinValue = MinValue
    End Sub

#End Region
    ''' <summary>
    ''' Shadows Form.Text, so assigning Text fills the label, not the caption.
    ''' </summary>
    Public Shadows Property Text
        Get
            Text = Me.lblMessaggio.Text
        End Get
        Set(ByVal Value)
            Me.lblMessaggio.Text = Value
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return Me.PB.Value
        End Get
        Set(ByVal Value As Integer)
            ' The ProgressBar throws if Value is outside Minimum..Maximum.
            Me.PB.Value = Value
            If Me.PB.Maximum > Me.PB.Minimum Then
                ' For example, 50 of 0..200 shows "AutoZIP - 25%", and 150 of 100..300 too.
                MyBase.Text = "AutoZIP - " & ((Value - Me.PB.Minimum) / (Me.PB.Maximum - Me.PB.Minimum)).ToString("0%")
            Else
                ' This avoids dividing by an empty range.
                MyBase.Text = "AutoZIP - 100%"
            End If


            ' Pumps messages so the bar repaints and clicks such as cancel are handled during long
            ' work on the UI thread.
            System.Windows.Forms.Application.DoEvents()
        End Set
    End Property
    Public Property MaxValue() As Integer
        Get
            Return Me.PB.Maximum
        End Get
        Set(ByVal Value As Integer)
            Me.PB.Maximum = Value
        End Set
    End Property

    Public Property MinValue() As Integer
        Get
            Return Me.PB.Minimum
        End Get
        Set(ByVal Value As Integer)
            Me.PB.Minimum = Value
        End Set
    End Property

    Private Sub cmdAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnnulla.Click
        Common.cancelRequested = True
        ' Disabling both buttons stops repeated cancel clicks.
        Me.cmdAnnulla.Enabled = False
        Me.cmdMinimize.Enabled = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub cmdMinimize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMinimize.Click
        ' Minimizes the owner together with this window.
        Me.Owner.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
    End Sub

    Private Sub frmProgress_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Undoes the disabling done by a cancel click whenever the form is shown again.
        If Me.Visible = True Then
            Me.cmdAnnulla.Enabled = True
            Me.cmdMinimize.Enabled = True
        End If
    End Sub
End Class
