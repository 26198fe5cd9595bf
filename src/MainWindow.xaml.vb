' The main window's shutdown step saves its position, size and environment-specific settings under
' the current user's registry, closes the shared connection if it is open, and then closes any
' companion windows that are still open. Its fields hold state flags, fixed-size per-item arrays
' and date markers that the window keeps while it is open. On close, the registry write comes
' first and is skipped except for the version when m_bOpenForCheckDate is set. Closing the
' companion windows sits in Finally, so it runs even when an earlier step fails or exits early.
#Region "Imports"
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.OleDb
Imports System.Net.Http
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Windows.Input.Mouse
Imports System.Windows.Resources
Imports Microsoft.Win32
#End Region

Partial Public Class MainWindow
    Inherits Window

#Region "Constants"
    ''' <summary>
    ''' Fixed captions for the three possible allergy answers: no, yes and not determined.
    ''' </summary>
    Private Const Allergie_Nee As String = "Allergie voor anesthesie: Nee"
    Private Const Allergie_Ja As String = "Allergie voor anesthesie: Ja"
    Private Const Allergie_NietBepaald As String = "Allergie voor anesthesie: Niet bepaald"
    ''' <summary>
    ''' ChrW(160) is the non-breaking space, so text joined with it is not wrapped or collapsed at
    ''' those points.
    ''' </summary>
    Private Const NonPrintableASCII_160 As String = ChrW(160)
    Private Const SaveResult_NotSaved As String = NonPrintableASCII_160 & "Resultaat" & NonPrintableASCII_160 & "bevraging" & NonPrintableASCII_160
    ''' <summary>
    ''' Unlike the not-saved caption, this one ends with an ordinary space after "opgeslagen"
    ''' instead of a non-breaking space.
    ''' </summary>
    Private Const SaveResult_Saved As String = NonPrintableASCII_160 & "Resultaat" & NonPrintableASCII_160 & "bevraging opgeslagen "
#End Region

#Region "Variables"
    Private m_bIsLoading As Boolean = True
    Private m_bWebSiteVisible As Boolean = False
    Private m_bWebView2Active As Boolean = False
    Private m_bWebView2Loaded As Boolean = False
    Private m_bContentRendered As Boolean = False
    Private m_bOpenForCheckDate As Boolean = False
    Private m_bOpenFromTabPoint As Boolean = False
    Private m_bIsMaximized As Boolean = False
    Private m_bIsSaved As Boolean = False
    Private m_iOperator_ID As Integer = 0
    Private m_lCovid_Current As Integer
    Private m_lCovid_Drasatra As Integer
    ''' <summary>
    ''' An upper bound of 239 gives 240 elements, indices 0 to 239. ReadOnly fixes only the array
    ''' reference, so its elements can still be changed.
    ''' </summary>
    Private ReadOnly m_iAnamnesisMatrix(239) As Integer
    Private ReadOnly m_lAnamnesisMatrixRalveVio(239) As Integer
    Private ReadOnly m_lAnamnesisMatrixTextNumber(239) As Integer
    Private m_lAnamnesisMatrix_Drasatra(239) As Integer
    Private m_lAnamnesisMatrix_MeldaVik(239) As Integer
    Private m_dateLastAnamnesis As Date
    Private m_dateLastMisc As Date
    ''' <summary>
    ''' The string literal is converted to a Date when the field is initialized. "1/1/1900" reads
    ''' the same whether day or month comes first.
    ''' </summary>
    Private m_dateLastSaved As Date = "1/1/1900"
    Private m_dateCovid_Last As Date = "1/1/1900"
    Private m_dateAnamnesisMatrix(239) As Date
    Private m_dateAnamnesisMatrix_Drasatra(239) As Date
    Private m_strWhere As String = String.Empty
    Private m_strExtraSmallImageSource As String = "16"
    Private m_strSmallImageSource As String = "16"
    Private m_strLargeImageSource As String = "32"
    Private m_strExtraLargeImageSource As String = "48"
    Private ReadOnly m_strExtraSmallImageSource_Datepicker As String = "16"

    ''' <summary>
    ''' A one-element array (index 0 only).
    ''' </summary>
    Private Practice_Agb_NotAvailable(0) As String
    Private LastAnswer_Agb_NotAvailable As Microsoft.VisualBasic.MsgBoxResult = MsgBoxResult.Cancel
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "MainWindow Event Handlers"
    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Try
            ' CreateSubKey opens the subkey if it exists or creates it, and returns it writable.
            Dim registryKey As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey(RegistryPath & "RalveVio")
            If registryKey Is Nothing = False Then
                registryKey.SetValue("RalveVio_Version", My.Application.Info.Version.ToString)
                ' Als de ingestelde datum verzonden is, dan m_bOpenForCheckDate = True en geen RalveVio_CheckDate setten
                If m_bOpenForCheckDate = False Then
                    If WindowState = WindowState.Normal Then
                        registryKey.SetValue("IsMaximized", False)
                        registryKey.SetValue("Left", Left)
                        registryKey.SetValue("Top", Top)
                        registryKey.SetValue("Width", Width)
                        registryKey.SetValue("Height", Height)
                    ElseIf WindowState = WindowState.Maximized Then
                        ' A maximized window stores a rectangle inset by 180 on each side. For
                        ' example, 0,0 at 1920x1080 is saved as 180,180 at 1560x720. A minimized
                        ' window matches neither branch, so no geometry is written.
                        registryKey.SetValue("Left", Left + 180)
                        registryKey.SetValue("Top", Top + 180)
                        registryKey.SetValue("Width", Width - 360)
                        registryKey.SetValue("Height", Height - 360)
                        registryKey.SetValue("IsMaximized", True)
                    End If

                    ' Production and test use different value names, so settings from one
                    ' environment never overwrite the other's.
                    If IsProduction = True Then
                        registryKey.SetValue("RalveVio_Api", URL_RalveVio_Api)
                        registryKey.SetValue("RalveVio_PracticeAdmin", URL_RalveVio_PracticeAdmin)

                        registryKey.SetValue("OpenInSeparateWindow2", OpenInSeparateWindow)
                        registryKey.SetValue("IsHTML", IsHTML)
                        registryKey.SetValue("DelayTimeInMonths", DelayTimeInMonths)
                        registryKey.SetValue("DelayTimeInMonths_EMail", DelayTimeInMonths_EMail)
                    Else
                        registryKey.SetValue("RalveVio_Api_Test", URL_RalveVio_Api)
                        registryKey.SetValue("RalveVio_PracticeAdmin_Test", URL_RalveVio_PracticeAdmin)

                        registryKey.SetValue("OpenInSeparateWindow_Test2", OpenInSeparateWindow)
                        registryKey.SetValue("IsHTML_Test", IsHTML)
                        registryKey.SetValue("DelayTimeInMonths_Test", DelayTimeInMonths)
                        registryKey.SetValue("DelayTimeInMonths_EMail_Test", DelayTimeInMonths_EMail)
                    End If
                End If
            End If

            If con Is Nothing Then
                ' Exit Try leaves the outer Try, but its Finally still runs, so the companion
                ' windows are closed anyway.
                Exit Try
            End If

            Try
                ' ConnectionState is a flag set. Masking it with Open and comparing with Nothing,
                ' which is 0 here, tests whether the Open bit is set.
                If (con.State And Data.ConnectionState.Open) <> Nothing Then
                    con.Close()
                End If
            Catch ex As Exception
                ' A failure while closing is reported here and does not reach the outer handler.
                MsgBox("MainWindow_Closed: " & Err.Description, MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            End Try
        Catch ex As Exception
            MsgBox("MainWindow_Closed: " & Err.Description, MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        Finally
            ' Even snel WindowAbout afsluiten
            Try
                ' Zorgt ervoor dat deze wordt afgesloten als WindowAbout niet is afgesloten
                If My.Windows.m_WindowAbout Is Nothing = False Then My.Windows.WindowAbout.Close()
                ' The m_ fields are tested instead of the window properties, so only windows that
                ' already exist are closed.
                If My.Windows.m_WindowWebSite Is Nothing = False Then My.Windows.WindowWebSite.Close()
                If My.Windows.m_WindowSettings Is Nothing = False Then My.Windows.WindowSettings.Close()
            Catch ex As Exception
                MsgBox("MainWindow_Closed: WindowAbout en windowWebSite windowSettings not closed?: " & Err.Description, MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            End Try
        End Try
    End Sub


#End Region

End Class
