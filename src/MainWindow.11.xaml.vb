Imports System
Imports System.Data.Odbc
Imports System.Math
Imports System.Net.Mail
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports Microsoft.Web.WebView2.Wpf
Imports Newtonsoft.Json
Imports Microsoft.Web.WebView2.Core

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Friend WithEvents RibbonApplicationMenu As System.Windows.Controls.Ribbon.RibbonApplicationMenu

    Friend WithEvents RibbonApplicationMenu_About As System.Windows.Controls.Ribbon.RibbonButton

    Friend WithEvents RibbonApplicationMenu_Close As System.Windows.Controls.Ribbon.RibbonButton

    Friend WithEvents RibbonApplicationMenuMenuItem_WebSite_Open As System.Windows.Controls.Ribbon.RibbonApplicationMenuItem

    Friend WithEvents RibbonApplicationMenuMenuItem_WebSite_LogIn As System.Windows.Controls.Ribbon.RibbonApplicationMenuItem

    Friend WithEvents RibbonApplicationMenuMenuItem_Save As System.Windows.Controls.Ribbon.RibbonApplicationMenuItem

    Friend WithEvents RibbonApplicationMenuMenuItem_Setting As System.Windows.Controls.Ribbon.RibbonApplicationMenuItem

    Friend WithEvents RibbonApplicationMenuMenuItem_PDF As System.Windows.Controls.Ribbon.RibbonApplicationMenuItem

    Friend WithEvents RibbonTab_Tab_Start_Group_Patient As System.Windows.Controls.Ribbon.RibbonGroup

    Friend WithEvents RibbonTab_Tab_Start_Group_Patient_Image_Gender As System.Windows.Controls.Image

    Friend WithEvents lblAanschrijfnaam As System.Windows.Controls.TextBlock

    Friend WithEvents lblGeboortedatum As System.Windows.Controls.TextBlock

    Friend WithEvents lblGeboortedatum_Value As System.Windows.Controls.TextBlock

    Friend WithEvents lblPatient As System.Windows.Controls.TextBlock

    Friend WithEvents lblPatientnummer As System.Windows.Controls.TextBlock

    Friend WithEvents lblBSN As System.Windows.Controls.TextBlock

    Friend WithEvents lblBSN_Value As System.Windows.Controls.TextBlock

    Friend WithEvents RibbonTab_Tab_Clipboard_Group_Clipboard As System.Windows.Controls.Ribbon.RibbonGroup

    Friend WithEvents RibbonTab_Tab_Start_Group_Save As System.Windows.Controls.Ribbon.RibbonGroup

    Friend WithEvents RibbonTab_Tab_Start_Group_Save_RibbonButton_Save As System.Windows.Controls.Ribbon.RibbonButton

    Friend WithEvents imgSendMail_Serial As System.Windows.Controls.Image

    Friend WithEvents lblSendMail_Serial As System.Windows.Controls.Label

    Friend WithEvents imgTab_ShowPatient_Single As System.Windows.Controls.Image

    Friend WithEvents DataGridAllergie As System.Windows.Controls.DataGrid

    Friend WithEvents DataGridCovid As System.Windows.Controls.DataGrid

    Friend WithEvents DataGridMedicijn As System.Windows.Controls.DataGrid

    Friend WithEvents DataGridAnamnese As System.Windows.Controls.DataGrid

    Friend WithEvents lbl_Allergie As System.Windows.Controls.Label

    Friend WithEvents lbl_MTI As System.Windows.Controls.Label

    Friend WithEvents lbl_Medicaties As System.Windows.Controls.Label

    Friend WithEvents lblAsaCurrent_Tekst As System.Windows.Controls.Label

    Friend WithEvents lblAsaCurrent_Value As System.Windows.Controls.Label

    Friend WithEvents lblAsaCurrent_Date As System.Windows.Controls.Label

    Friend WithEvents lblAnamnese_Tekst As System.Windows.Controls.Label

    Friend WithEvents lblAnamnese_Value As System.Windows.Controls.Label

    Friend WithEvents lblAnamnese_Date As System.Windows.Controls.Label

    Friend WithEvents lblCovid_Tekst_MeldaVik As System.Windows.Controls.Label

    Friend WithEvents lblCovid_Value_MeldaVik As System.Windows.Controls.Label

    Friend WithEvents lblCovid_Date_MeldaVik As System.Windows.Controls.Label

    Friend WithEvents lblCovid_Tekst_Drasatra As System.Windows.Controls.Label

    Friend WithEvents lblCovid_Value_Drasatra As System.Windows.Controls.Label

    Friend WithEvents lblCovid_Date_Drasatra As System.Windows.Controls.Label

    Friend WithEvents lbl_StatusPatient As System.Windows.Controls.Label

    Friend WithEvents lbl_URL As System.Windows.Controls.Label

    Friend WithEvents lblPatientgegevens As System.Windows.Controls.Label

    Friend WithEvents imgSendMail As System.Windows.Controls.Image

    Friend WithEvents lblSendMail As System.Windows.Controls.Label


    ''' <summary>
    ''' Puts a backslash before every double quote and leaves all other characters as they are, so
    ''' the result is one character longer for each quote. The replacement text is not scanned
    ''' again, so a quote is never escaped twice. For the example in the comment below,
    ''' c:\input_"\data"\bestand.dat becomes c:\input_\"\data\"\bestand.dat, which is two characters
    ''' longer because it held two quotes.
    ''' </summary>
    Private Function ReplaceQuotes(ByVal sString As String) As String
        ' Voorbeeld gebruik: ReplaceQuotes("c:\input_""\data""\bestand.dat")
        Return Replace(sString, """", "\""")
    End Function

End Class
