Namespace Request
    ''' <summary>
    ''' Plain data object for the practice's private tariffs.
    ''' </summary>
    Public Class Tarieven
        Public Property Tarief As List(Of Tarief)
    End Class
End Namespace
