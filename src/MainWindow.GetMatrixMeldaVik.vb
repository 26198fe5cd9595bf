' Finds a key in the member array m_lAnamnesisMatrixRalveVio and returns the m_iAnamnesisMatrix
' entry at the same index, passing back the matching text number by reference.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Windows.Controls.Primitives
Imports System.Data.OleDb
Imports System.Windows
Imports Microsoft.Web.WebView2.Core
Imports System.Runtime.InteropServices.ComTypes
Imports System.Net.Http
Imports System.Net.Mail
Imports System.Security.Policy
Imports System.Diagnostics.Eventing
Imports System.Windows.Documents.DocumentStructures
Imports System.Diagnostics.Tracing
Imports System.Xaml

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Function GetMatrixMeldaVik(ByVal lAnamnesisMatrixRalveVio As Integer, ByRef lAnamnesisMatrixTextNumber As Integer) As Integer

        Try

            Dim l As Integer
            ' The one index l reads all three arrays, so they must share bounds; a shorter array
            ' throws into the Catch.
            For l = LBound(m_lAnamnesisMatrixRalveVio, 1) To UBound(m_lAnamnesisMatrixRalveVio, 1)
                If m_lAnamnesisMatrixRalveVio(l) = lAnamnesisMatrixRalveVio Then

                    ' Only the first match counts; later duplicates are ignored.
                    lAnamnesisMatrixTextNumber = m_lAnamnesisMatrixTextNumber(l)
                    GetMatrixMeldaVik = m_iAnamnesisMatrix(l)

                    Exit Function
                End If
            Next l

            ' A miss gives zero for both, the same as a stored zero.
            lAnamnesisMatrixTextNumber = 0
            GetMatrixMeldaVik = 0

        Catch ex As Exception
            ' The ByRef text number is not reset here, so it may keep the caller's value.
            GetMatrixMeldaVik = 0
        End Try

    End Function

End Class
