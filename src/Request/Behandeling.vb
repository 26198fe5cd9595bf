Namespace Request
    ''' <summary>
    ''' Plain data object for one treatment line of the patient's history.
    ''' </summary>
    Public Class Behandeling
        Public Property Treatment_Treatment_ID As Integer
        Public Property Treatment_TreatmentDate As Date
        Public Property Item_ID As Integer
        Public Property Item_TariffPrivate_ID As Integer
        Public Property Item_AmountElementSurfaces As Integer
        Public Property Item_Authorization_Number As String
        Public Property TariffPrivate_Description As String
    End Class
End Namespace
