Namespace Request
    ''' <summary>
    ''' Plain data object for the treatment history of the current patient.
    ''' </summary>
    Public Class Historie
        Public Property Behandelingen As List(Of Behandeling)
    End Class
End Namespace
