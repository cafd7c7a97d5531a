' Holds SMTP settings in public fields and sends one plain text message through the platform SMTP
' client. IsDefined tells whether host, sender and destination are all set, since the user name is
' optional.
Imports System.Net

Public Class MailManager

	Public Host, Username, Password, Sender, Destination As String

	Public Sub New()
		Host = String.Empty
		Username = String.Empty
		Password = String.Empty
		Sender = String.Empty
		Destination = String.Empty
	End Sub

	ReadOnly Property IsDefined() As Boolean
		Get
			Return Not (String.IsNullOrEmpty(Host) OrElse String.IsNullOrEmpty(Sender) OrElse String.IsNullOrEmpty(Destination))
		End Get
	End Property

   Public Sub SendMail(ByVal subject As String, ByVal message As String)
     Dim smtpClient As New Mail.SmtpClient

     With smtpClient
       .Host = Host

       ' Credentials are attached only when a user name is given.
       If (Not String.IsNullOrEmpty(Username)) Then
         .UseDefaultCredentials = False
         .Credentials = New NetworkCredential(Username, Password)
       End If

       .Send(Sender, Destination, subject, message)


     End With

   End Sub
 End Class
