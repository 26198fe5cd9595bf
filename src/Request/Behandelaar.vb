Namespace Request
    ''' <summary>
    ''' Plain data object for the care professional (operator) of the practice.
    ''' </summary>
    Public Class Behandelaar
        Public Property PracticeAgb As String
        Public Property CareProfessionalId As String
        Public Property Initials As String
        Public Property LastName As String
        Public Property Specialty As String
        Public Property BigNumber As String
        Public Property KnmtNumber As String
        Public Property AgbCode As String
        Public Property Email As String
    End Class
End Namespace
