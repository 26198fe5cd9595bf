Namespace Request
    ''' <summary>
    ''' Plain data object for one answered question of the anamnesis.
    ''' </summary>
    Public Class AnamneseItem
        Public Property Page As Integer
        Public Property Kolom78 As Integer
        Public Property Row40 As Integer
        Public Property QuestionId As Integer
        Public Property Question As String
        Public Property Answer As String
        Public Property AsaScore As String
    End Class
End Namespace
