Namespace Request
    ''' <summary>
    ''' Plain data object for one medication of the patient.
    ''' </summary>
    Public Class Medicijn
        Public Property Name As String
        Public Property GenericName As String
        Public Property Dosage As String
    End Class
End Namespace
