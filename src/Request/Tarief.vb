Namespace Request
    ''' <summary>
    ''' Plain data object for one private tariff.
    ''' </summary>
    Public Class Tarief
        Public Property TariffPrivate_ID As Integer
        Public Property Abbreviation_Dutch As String
        Public Property Description_Dutch As String
        Public Property Dosage As String
    End Class
End Namespace
