Namespace Request
    ''' <summary>
    ''' Orders anamnesis items ascending on the field that CompareType names.
    ''' </summary>
    Public Class AnamneseItemComparer
        Implements IComparer(Of AnamneseItem)

        Public Enum CompareType
            QuestionId
        End Enum

        Private ReadOnly m_CompareType As CompareType

        Public Sub New(ByVal oCompareType As CompareType)
            m_CompareType = oCompareType
        End Sub

        ''' <summary>
        ''' Both items must not be Nothing, because QuestionId is read directly from each.
        ''' </summary>
        Public Function Compare(ByVal x As AnamneseItem, ByVal y As AnamneseItem) As Integer Implements IComparer(Of AnamneseItem).Compare
            ' Integer.CompareTo returns a negative number for QuestionId 3 against 7, so sorting
            ' with this comparer puts 3 first; equal ids return zero.
            Return x.QuestionId.CompareTo(y.QuestionId)
        End Function
    End Class
End Namespace
