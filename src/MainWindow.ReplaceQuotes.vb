Imports System
Imports System.Data.Odbc
Imports System.Math
Imports System.Net.Mail
Imports System.Drawing
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports Microsoft.Web.WebView2.Wpf
Imports Newtonsoft.Json
Imports Microsoft.Web.WebView2.Core

Partial Public Class MainWindow
    Inherits System.Windows.Window



    ''' <summary>
    ''' Doubles every backslash and puts a backslash before every double quote, so the text reads
    ''' back the same from a JSON string. The replacement text is not scanned again, so nothing is
    ''' escaped twice. For the example in the comment below, c:\input_"\data"\bestand.dat becomes
    ''' c:\\input_\"\\data\"\\bestand.dat.
    ''' </summary>
    Private Function ReplaceQuotes(ByVal sString As String) As String
        ' Voorbeeld gebruik: ReplaceQuotes("c:\input_""\data""\bestand.dat")
        Return Replace(Replace(sString, "\", "\\"), """", "\""")
    End Function

End Class
