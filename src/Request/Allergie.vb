Namespace Request
    ''' <summary>
    ''' Plain data object for one allergy of the patient.
    ''' </summary>
    Public Class Allergie
        Public Property Name As String
        Public Property Dosage As String
    End Class
End Namespace
