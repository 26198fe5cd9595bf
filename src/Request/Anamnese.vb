Namespace Request
    ''' <summary>
    ''' Plain data object for the anamnesis of the current patient.
    ''' </summary>
    Public Class Anamnese
    End Class
End Namespace
