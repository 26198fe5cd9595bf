Imports Microsoft.Win32
Imports System.Windows.Threading
Imports System.Threading.Thread
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json.Converters
Imports System.Net.Mime.MediaTypeNames
Imports System.Net.Http
Imports Microsoft.Web.WebView2.Core

Partial Public Class MainWindow
    Inherits System.Windows.Window


End Class
