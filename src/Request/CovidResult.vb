Namespace Request
    ''' <summary>
    ''' Plain data object for one answer of the COVID triage.
    ''' </summary>
    Public Class CovidResult
        Public Property Id As String
        Public Property Id_Major As Integer
        Public Property Id_Minor As Integer
        Public Property Question As String
        Public Property Answer As String
    End Class
End Namespace
