' Shows a web page in an embedded browser when the window loads. After each navigation it turns
' off the browser's script error dialogs.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Navigation

Public Class WindowWebSite

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Me.WebBrowserWebSite.Navigate("http://www.ralvevio.com")


        Catch ex As Exception
            ' A navigation failure is reported in a message box instead of propagating out of the
            ' Loaded handler.
            MessageBox.Show("windowWebSite Window_Loaded fout:" & Environment.NewLine & Environment.NewLine & ex.Message, ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
    End Sub

    Private Sub WebBrowserWebSite_Navigated(sender As Object, e As NavigationEventArgs) Handles WebBrowserWebSite.Navigated
        HideScriptErrors(WebBrowserWebSite, True)
    End Sub
    ''' <summary>
    ''' Reads the browser's private ActiveX object through reflection and sets its Silent property
    ''' to Hide. If the field or object is absent nothing happens, and any exception is swallowed.
    ''' </summary>
    Private Sub HideScriptErrors(wb As WebBrowser, Hide As Boolean)
        Try
            Dim fld = GetType(WebBrowser).GetField("_axIWebBrowser2", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If fld IsNot Nothing Then
                Dim obj = fld.GetValue(wb)
                If obj IsNot Nothing Then
                    obj.GetType().InvokeMember("Silent", Reflection.BindingFlags.SetProperty, Nothing, obj, New Object() {Hide})
                End If
            End If
        Catch
        End Try
    End Sub

End Class
