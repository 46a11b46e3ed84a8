' Stand-in for Microsoft Outlook (Microsoft.Office.Interop.Outlook): the types, members and enums
' Ostalo._PosljiOutLookOffice calls. There is no mail window here: a mail item that is displayed
' or sent is written, with its recipients, subject, body and attachments, as an .eml file into the
' folder "outbox" beside the program. CreateObject finds it by its ProgId "Outlook.Application".
Imports System.Net.Mail
Imports System.Runtime.InteropServices

Namespace Global.Microsoft.Office.Interop.Outlook

    <ProgId("Outlook.Application")>
    Public Class Application
        ''' <summary>The mail profile; it has no accounts here.</summary>
        Public ReadOnly Property Session As New [NameSpace]

        Public Function CreateItem(ByVal ItemType As OlItemType) As Object
            Return New MailItem(Me)
        End Function

        ''' <summary>No Outlook window is open.</summary>
        Public Function ActiveWindow() As Object
            Return Nothing
        End Function
    End Class

    Public Class [NameSpace]
        Public ReadOnly Property Accounts As New Accounts
    End Class

    Public Class Accounts
        Private ReadOnly _aRacuni As New List(Of Account)

        Default Public ReadOnly Property Item(ByVal Index As Object) As Account
            Get
                Return _aRacuni(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _aRacuni.Count
            End Get
        End Property
    End Class

    Public Class Account
        Public Property SmtpAddress As String
    End Class

    Public Class MailItem
        Public Property [To] As String = ""
        Public Property CC As String = ""
        Public Property BCC As String = ""
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property HTMLBody As String = ""
        Public Property BodyFormat As OlBodyFormat = OlBodyFormat.olFormatPlain
        Public Property Importance As OlImportance = OlImportance.olImportanceNormal
        Public Property Sensitivity As OlSensitivity = OlSensitivity.olNormal
        Public Property SendUsingAccount As Account
        Public ReadOnly Property Attachments As New Attachments
        Public ReadOnly Property UserProperties As UserProperties

        Friend Sub New(ByVal objApp As Application)
            UserProperties = New UserProperties With {.Application = objApp}
        End Sub

        ''' <summary>Outlook would show the mail for the user to send; here it goes to the outbox as it is.</summary>
        Public Sub Display(Optional ByVal Modal As Object = Nothing)
            Send()
        End Sub

        Public Sub Send()
            Dim objSporocilo As New MailMessage()
            Dim sPosiljatelj As String = If(SendUsingAccount Is Nothing, Environment.UserName & "@" & Environment.MachineName, SendUsingAccount.SmtpAddress)
            objSporocilo.From = New MailAddress(sPosiljatelj)
            Dodaj(objSporocilo.To, [To])
            Dodaj(objSporocilo.CC, CC)
            Dodaj(objSporocilo.Bcc, BCC)
            objSporocilo.Subject = Subject
            objSporocilo.IsBodyHtml = BodyFormat = OlBodyFormat.olFormatHTML
            objSporocilo.Body = If(objSporocilo.IsBodyHtml, HTMLBody, Body)
            objSporocilo.BodyEncoding = New Text.UTF8Encoding(False)
            ' The pickup file leaves out blind copies: they are kept in a header of their own.
            If objSporocilo.Bcc.Count > 0 Then objSporocilo.Headers.Add("X-Bcc", objSporocilo.Bcc.ToString())
            objSporocilo.Priority = If(Importance = OlImportance.olImportanceHigh, MailPriority.High, If(Importance = OlImportance.olImportanceLow, MailPriority.Low, MailPriority.Normal))
            For Each sDatoteka As String In Attachments._aDatoteke
                objSporocilo.Attachments.Add(New Attachment(sDatoteka))
            Next
            Dim sMapa As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "outbox")
            IO.Directory.CreateDirectory(sMapa)
            Dim objSmtp As New SmtpClient() With {.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, .PickupDirectoryLocation = sMapa}
            objSmtp.Send(objSporocilo)
        End Sub

        ''' <summary>Addresses separated by ";" as Outlook takes them.</summary>
        Private Shared Sub Dodaj(ByVal aNaslovi As MailAddressCollection, ByVal sNaslovi As String)
            For Each s As String In sNaslovi.Split(";"c)
                If s.Trim() <> "" Then aNaslovi.Add(s.Trim())
            Next
        End Sub
    End Class

    Public Class Attachments
        Friend ReadOnly _aDatoteke As New List(Of String)

        Public Function Add(ByVal Source As Object, Optional ByVal Type As Object = Nothing, Optional ByVal Position As Object = Nothing, Optional ByVal DisplayName As Object = Nothing) As Object
            _aDatoteke.Add(CStr(Source))
            Return Source
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _aDatoteke.Count
            End Get
        End Property
    End Class

    Public Class UserProperties
        Public Property Application As Application
    End Class

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Enum OlBodyFormat
        olFormatPlain = 1
        olFormatHTML = 2
    End Enum

    Public Enum OlImportance
        olImportanceLow = 0
        olImportanceNormal = 1
        olImportanceHigh = 2
    End Enum

    Public Enum OlSensitivity
        olNormal = 0
    End Enum

End Namespace
