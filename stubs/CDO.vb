' Stands in for the Windows COM library CDO (Collaboration Data Objects), which this machine does
' not have: only the members that QuareTix calls. Send hands the message on to MailKit.
Imports System.IO
Imports MailKit.Net.Smtp
Imports MailKit.Security
Imports MimeKit

Namespace CDO

    Public Enum CdoSendUsing
        cdoSendUsingPort = 2
    End Enum

    Public Enum CdoPostUsing
        cdoPostUsingPort = 2
    End Enum

    Public Enum CdoProtocolsAuthentication
        cdoBasic = 1
    End Enum

    Public Enum CdoMHTMLFlags
        cdoSuppressStyleSheets = 16
    End Enum

    ''' <summary>
    ''' The settings of a message, under the http://schemas.microsoft.com/cdo/configuration/ names.
    ''' </summary>
    Public Class Configuration
        Public Const SCHEMA As String = "http://schemas.microsoft.com/cdo/configuration/"

        Public ReadOnly Property Fields As New ADODB.Fields

        Friend Function GetSetting(ByVal strName As String) As Object
            Return Fields.GetValue(SCHEMA & strName)
        End Function
    End Class

    ''' <summary>
    ''' A part of the message body; only its character set is used.
    ''' </summary>
    Public Class BodyPart
        Public Property Charset As String
    End Class

    Public Class Message
        Public Property Configuration As New Configuration
        Public ReadOnly Property Fields As New ADODB.Fields
        Public ReadOnly Property BodyPart As New BodyPart
        Public ReadOnly Property TextBodyPart As New BodyPart
        Public ReadOnly Property HTMLBodyPart As New BodyPart
        Public Property Subject As String
        Public Property TextBody As String
        Public Property HTMLBody As String
        Public Property From As String
        Public Property [To] As String
        Public Property Sender As String

        ''' <summary>
        ''' Reads the HTML file at strUrl into HTMLBody.
        ''' </summary>
        Public Sub CreateMHTMLBody(ByVal strUrl As String, ByVal Flags As CdoMHTMLFlags, ByVal strUserName As String, ByVal strPassword As String)
            HTMLBody = File.ReadAllText(strUrl)
        End Sub

        ''' <summary>
        ''' Sends the message through MailKit to the SMTP server that the configuration names,
        ''' encrypted from the first byte when smtpusessl is True, as CDO does.
        ''' </summary>
        Public Sub Send()
            Dim oMail As New MimeMessage
            oMail.From.AddRange(InternetAddressList.Parse(From))
            oMail.To.AddRange(InternetAddressList.Parse([To]))
            If Not String.IsNullOrEmpty(Sender) Then oMail.Sender = MailboxAddress.Parse(Sender)
            oMail.Subject = Subject
            Dim oBody As TextPart
            Dim strBody As String
            Dim strCharset As String
            If Not String.IsNullOrEmpty(HTMLBody) Then
                oBody = New TextPart("html")
                strBody = HTMLBody
                strCharset = HTMLBodyPart.Charset
            Else
                oBody = New TextPart("plain")
                strBody = TextBody
                strCharset = TextBodyPart.Charset
            End If
            If String.IsNullOrEmpty(strCharset) Then strCharset = BodyPart.Charset
            If String.IsNullOrEmpty(strCharset) Then
                oBody.Text = strBody
            Else
                oBody.SetText(strCharset, strBody)
            End If
            oMail.Body = oBody

            Dim oPort As Object = Configuration.GetSetting("smtpserverport")
            Dim bUseSSL As Boolean = CBool(If(Configuration.GetSetting("smtpusessl"), False))
            Using oClient As New SmtpClient
                Dim oTimeout As Object = Configuration.GetSetting("smtpconnectiontimeout")
                If oTimeout IsNot Nothing Then oClient.Timeout = CInt(oTimeout) * 1000
                oClient.Connect(CStr(Configuration.GetSetting("smtpserver")), If(oPort Is Nothing, 25, CInt(oPort)), If(bUseSSL, SecureSocketOptions.SslOnConnect, SecureSocketOptions.None))
                If CInt(If(Configuration.GetSetting("smtpauthenticate"), 0)) = CdoProtocolsAuthentication.cdoBasic Then
                    oClient.Authenticate(CStr(Configuration.GetSetting("sendusername")), CStr(Configuration.GetSetting("sendpassword")))
                End If
                oClient.Send(oMail)
                oClient.Disconnect(True)
            End Using
        End Sub
    End Class

End Namespace
