' Converts text through an ADODB.Stream, encoding a string to bytes in one charset and decoding
' bytes in another, and finds the index of a code within the m_lAnamnesisMatrixRalveVio bounds.
' Both lookups scan linearly, return the first matching index, and return 0 when nothing matches
' or any exception occurs.
Imports System.Windows.Threading
Imports System.IO
Imports ADODB
Imports Microsoft.Win32

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Function StringToBytes(Str As String, Charset As String) As Byte()
        Dim S = New ADODB.Stream
        S.Type = StreamTypeEnum.adTypeText
        S.Charset = Charset
        S.Open()
        S.WriteText(Str)
        S.Flush()
        ' Rewinding to 0 is required because ADODB only lets Type change at position 0, and Read
        ' then returns every written byte.
        S.Position = 0
        S.Type = StreamTypeEnum.adTypeBinary
        Dim Result As Byte() = S.Read
        S.Close()
        Return Result
    End Function

    Private Function BytesToString(Bytes As Byte(), Charset As String) As String
        Dim S = New ADODB.Stream
        S.Charset = Charset
        S.Type = StreamTypeEnum.adTypeBinary
        S.Open()
        S.Write(Bytes)
        S.Flush()
        S.Position = 0
        ' Switching back to text at position 0 makes ReadText decode from the first byte using
        ' Charset.
        S.Type = StreamTypeEnum.adTypeText
        Dim Result = S.ReadText
        S.Close()
        Return Result
    End Function

    Private Function AlterCharset(Str As String, FromCharset As String, ToCharset As String) As String
        ' Encodes with FromCharset, then decodes those same bytes as ToCharset, so the text is
        ' reinterpreted rather than transcoded.
        Return BytesToString(StringToBytes(Str, FromCharset), ToCharset)
    End Function

    Private Function GetOrdinalNumber(lAnamnesisMatrixRalveVio As Integer) As Integer
        Try
            ' First match wins, so a duplicate value later in the array is never returned.
            For m = LBound(m_lAnamnesisMatrixRalveVio) To UBound(m_lAnamnesisMatrixRalveVio)
                If m_lAnamnesisMatrixRalveVio(m) = lAnamnesisMatrixRalveVio Then
                    Return m
                End If
            Next m
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function GetOrdinalNumberMeldaVik(lAnamnesisMatrixMeldaVik As Integer) As Integer
        Try
            For m = LBound(m_lAnamnesisMatrixRalveVio) To UBound(m_lAnamnesisMatrixRalveVio)
                ' Ignores the 10^4 and 10^5 digits, e.g. 12345678 compares as 12005678. Bounds
                ' come from m_lAnamnesisMatrixRalveVio, so a shorter m_iAnamnesisMatrix gives 0.
                If (m_iAnamnesisMatrix(m) \ 1000000) * 1000000 + m_iAnamnesisMatrix(m) Mod 10000 = (lAnamnesisMatrixMeldaVik \ 1000000) * 1000000 + lAnamnesisMatrixMeldaVik Mod 10000 Then
                    Return m
                End If
            Next m
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

End Class
