Imports Microsoft.Win32
Imports System.Windows.Threading
Imports System.Threading.Thread
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json.Converters
Imports System.Net.Mime.MediaTypeNames
Imports QuareTix.QuareTix
Imports QuareTix.LogIn
Imports System.Net.Http
Imports Microsoft.Web.WebView2.Core
Imports QuareTix.HtmlAgilityPack

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' WithEvents lets methods in this partial class bind to these controls with Handles clauses.
    ''' Assigning a different control to a field moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents lbl_InformatieDatum As System.Windows.Controls.Label
    Friend WithEvents comboBoxMessages As System.Windows.Controls.ComboBox
    Friend WithEvents imgTab_Drasatra As System.Windows.Controls.Image
    ''' <summary>
    ''' CoreWebView2 on this control is Nothing until its initialization finishes, so code that uses
    ''' it must wait for EnsureCoreWebView2Async or the CoreWebView2InitializationCompleted event.
    ''' </summary>
    Friend WithEvents WebBrowserRalveVio As Microsoft.Web.WebView2.Wpf.WebView2
    Friend WithEvents WebBrowserRalveVioOud As System.Windows.Controls.WebBrowser
    Friend WithEvents lblClickFirst As System.Windows.Controls.Label
    Friend WithEvents btnPrevious As System.Windows.Controls.Button
    Friend WithEvents imgPrevious As System.Windows.Controls.Image
    Friend WithEvents btnRefresh As System.Windows.Controls.Button
    Friend WithEvents imgRefreshPatient As System.Windows.Controls.Image
    Friend WithEvents lblRefreshPatient As System.Windows.Controls.Label
    Friend WithEvents btnRefreshWebsite As System.Windows.Controls.Button
    Friend WithEvents imgRefreshWebsite As System.Windows.Controls.Image
    Friend WithEvents lblRefreshWebsite As System.Windows.Controls.Label
    Friend WithEvents btnNext As System.Windows.Controls.Button
    Friend WithEvents imgNext As System.Windows.Controls.Image
    Friend WithEvents StatusBar As System.Windows.Controls.Primitives.StatusBar
    Friend WithEvents imgStatusbar_CurrentStatus As System.Windows.Controls.Image
    Friend WithEvents imgStatusbar_BrowserStatus As System.Windows.Controls.Image
    Friend WithEvents lblStatusBar_Browser As System.Windows.Controls.Label

End Class
