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


End Class
