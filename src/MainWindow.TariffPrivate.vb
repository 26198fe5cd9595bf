' Declares, in the MainWindow partial class, a delegate type that carries a dependency property
' with a value, and a private enum of tariff codes: fixed single codes plus three adjacent numeric
' ranges.
#Region " Imports "

Imports System
Imports System.Net.Http
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Ribbon
Imports Newtonsoft.Json

Imports QuareTix.Request
Imports System.Windows.Threading

#End Region

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Because the value is typed as Object, one delegate signature fits a dependency property of
    ''' any type.
    ''' </summary>
    Private Delegate Sub UpdateProgressBarDelegate(dp As DependencyProperty, value As Object)

    ''' <summary>
    ''' Treatment codes written to the patient's file. All single codes lie between Drasatra_Start
    ''' and Drasatra_End, except the two e-mail codes and Recept_Drasatra (5910), which fall
    ''' outside that span.
    ''' </summary>
    Private Enum TariffPrivate
        EMailVerzonden_Inschrijven = 5077
        EMailVerzonden_NieuweAnamnese = 5078
        Drasatra_Start = 5810
        Drasatra_End = 5899
        ''' <summary>
        ''' Unlike the Medicatie, Allergie and MTI pairs, here Ja has the lower value.
        ''' </summary>
        Toestemming_Ja = 5811
        Toestemming_Nee = 5812
        Anamnese_Opgeslagen_Misc = 5816
        Anamnese_Opgeslagen_Algemeen = 5817
        Anamnese_Opgeslagen_GeenWijzigen = 5818
        Anamnese_Opgeslagen_Datum = 5819
        Medicatie_Nee = 5880
        Medicatie_Ja = 5881
        Allergie_Nee = 5820
        Allergie_Ja = 5821
        MTI_Nee = 5870
        MTI_Ja = 5871
        Recept_Drasatra = 5910
        Covid_Drasatra_geen = 5822
        ''' <summary>
        ''' These three codes, 5823 to 5825, follow the same A1, A2, B order as 5862 to 5864.
        ''' </summary>
        Covid_Drasatra_A1 = 5823
        Covid_Drasatra_A2 = 5824
        Covid_Drasatra_B = 5825
        Covid_A1 = 5862
        Covid_A2 = 5863
        Covid_B = 5864
        ''' <summary>
        ''' The ranges touch without overlapping: 1099999 + 1 starts Recept and 1199999 + 1 starts
        ''' Covid, which spans only 2000 values.
        ''' </summary>
        Allergie_Start = 1000000
        Allergie_End = 1099999
        Recept_Start = 1100000
        Recept_End = 1199999
        Covid_Start = 1200000
        Covid_End = 1201999
    End Enum

End Class
