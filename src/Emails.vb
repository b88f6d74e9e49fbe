Imports System.Net.Configuration
Imports System.Net.Mail

''' <summary>
''' Sends the business mails through System.Net.Mail as the host's mailSettings/smtp section says.
''' </summary>
Public Class Emails

    Public Shared Sub Enviar(ByVal umEmail As Classes.Email)
        ' TryCast yields Nothing when the section is missing, so each later use checks smtp first.
        Dim smtp = TryCast(Configuration.ConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection)
        Using mensagem As New MailMessage()
            ' When no sender is configured, From is not set here.
            If smtp IsNot Nothing AndAlso Not String.IsNullOrEmpty(smtp.From) Then mensagem.From = New MailAddress(smtp.From)
            ' A Nothing recipient or CC list is read as empty.
            For Each endereco In If(umEmail.ToList, New List(Of String))
                mensagem.To.Add(endereco)
            Next
            For Each endereco In If(umEmail.CCList, New List(Of String))
                mensagem.CC.Add(endereco)
            Next
            If Not String.IsNullOrEmpty(umEmail.ReplyTo) Then mensagem.ReplyToList.Add(umEmail.ReplyTo)
            mensagem.Subject = umEmail.Assunto
            mensagem.Body = umEmail.Texto
            ' The body is always sent as HTML, so callers' text is read as markup.
            mensagem.IsBodyHtml = True
            Using cliente As New SmtpClient()
                ' Mono reads the section but does not apply the delivery method and pickup folder.
                If smtp IsNot Nothing AndAlso smtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory Then
                    cliente.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                    cliente.PickupDirectoryLocation = smtp.SpecifiedPickupDirectory.PickupDirectoryLocation
                    ' The pickup folder is created if it does not exist, and an existing folder is
                    ' left as it is.
                    IO.Directory.CreateDirectory(cliente.PickupDirectoryLocation)
                End If
                ' A send failure is not caught here and reaches the caller.
                cliente.Send(mensagem)
            End Using
        End Using
    End Sub

End Class
