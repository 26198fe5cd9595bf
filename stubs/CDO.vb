' Stands in for the Windows COM library CDO (Collaboration Data Objects), which this machine does
' not have: only the members that QuareTix calls. Send delivers over SMTP with System.Net.Mail.
Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Text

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
        ''' Sends the message to the SMTP server that the configuration names.
        ''' </summary>
        Public Sub Send()
            Using oMail As New MailMessage
                oMail.From = New MailAddress(From)
                oMail.To.Add([To])
                If Not String.IsNullOrEmpty(Sender) Then oMail.Sender = New MailAddress(Sender)
                oMail.Subject = Subject
                Dim strCharset As String
                If Not String.IsNullOrEmpty(HTMLBody) Then
                    oMail.Body = HTMLBody
                    oMail.IsBodyHtml = True
                    strCharset = HTMLBodyPart.Charset
                Else
                    oMail.Body = TextBody
                    strCharset = TextBodyPart.Charset
                End If
                If String.IsNullOrEmpty(strCharset) Then strCharset = BodyPart.Charset
                If Not String.IsNullOrEmpty(strCharset) Then
                    oMail.BodyEncoding = Encoding.GetEncoding(strCharset)
                    oMail.SubjectEncoding = oMail.BodyEncoding
                End If

                Dim oPort As Object = Configuration.GetSetting("smtpserverport")
                Using oClient As New SmtpClient(CStr(Configuration.GetSetting("smtpserver")), If(oPort Is Nothing, 25, CInt(oPort)))
                    oClient.EnableSsl = CBool(If(Configuration.GetSetting("smtpusessl"), False))
                    Dim oTimeout As Object = Configuration.GetSetting("smtpconnectiontimeout")
                    If oTimeout IsNot Nothing Then oClient.Timeout = CInt(oTimeout) * 1000
                    If CInt(If(Configuration.GetSetting("smtpauthenticate"), 0)) = CdoProtocolsAuthentication.cdoBasic Then
                        oClient.Credentials = New NetworkCredential(CStr(Configuration.GetSetting("sendusername")), CStr(Configuration.GetSetting("sendpassword")))
                    End If
                    oClient.Send(oMail)
                End Using
            End Using
        End Sub
    End Class

End Namespace
