' Stand-in for SendFileTo.MAPI, a wrapper of Windows' Simple MAPI (MAPISendMail): the members
' Ostalo._PosljiOutLookExpress calls. There is no mail client here: the mail, with its recipients,
' subject, body and attachments, is written as an .eml file into the folder "outbox" beside the
' program.
Imports System.Net.Mail

Namespace Global.SendFileTo

    Public Class MAPI
        Private ReadOnly _objSporocilo As New MailMessage()

        Public Sub AddAttachment(ByVal strAttachmentFileName As String)
            _objSporocilo.Attachments.Add(New Attachment(strAttachmentFileName))
        End Sub

        Public Sub AddRecipientTo(ByVal email As String)
            _objSporocilo.To.Add(email)
        End Sub

        Public Sub AddRecipientCC(ByVal email As String)
            _objSporocilo.CC.Add(email)
        End Sub

        Public Sub AddRecipientBCC(ByVal email As String)
            _objSporocilo.Bcc.Add(email)
        End Sub

        ''' <summary>Sends without showing the mail client's window.</summary>
        Public Sub SendMailDirect(ByVal strSubject As String, ByVal strBody As String)
            Poslji(strSubject, strBody)
        End Sub

        ''' <summary>The mail client's compose window would show here; the mail goes to the outbox as it is.</summary>
        Public Sub SendMailPopup(ByVal strSubject As String, ByVal strBody As String)
            Poslji(strSubject, strBody)
        End Sub

        Private Sub Poslji(ByVal strSubject As String, ByVal strBody As String)
            Dim sMapa As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "outbox")
            IO.Directory.CreateDirectory(sMapa)
            _objSporocilo.From = New MailAddress(Environment.UserName & "@" & Environment.MachineName)
            _objSporocilo.Subject = strSubject
            _objSporocilo.Body = strBody
            _objSporocilo.BodyEncoding = New Text.UTF8Encoding(False)
            Dim objSmtp As New SmtpClient()
            objSmtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
            objSmtp.PickupDirectoryLocation = sMapa
            objSmtp.Send(_objSporocilo)
        End Sub
    End Class

End Namespace
