Namespace Request
    ''' <summary>
    ''' Plain data object for the practice, with its SMTP settings for the questionnaire e-mail.
    ''' </summary>
    Public Class Praktijk
        Public Property PracticeAgb As String
        Public Property Name As String
        Public Property Address As String
        Public Property PostalCode As String
        Public Property City As String
        Public Property Email As String
        Public Property E_Mail_SMTPServer As String
        Public Property E_Mail_SMTPServerPort As String
        Public Property E_Mail_SendUserName As String
        Public Property E_Mail_SendPassword As String
        Public Property Practice_UseSSL As Boolean
        Public Property NumberOfPatients As Integer
    End Class
End Namespace
