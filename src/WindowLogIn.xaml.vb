' Opens the login page in the embedded browser when the window loads and, after each navigation,
' sets the underlying COM browser's Silent property so script-error dialogs are suppressed.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation

Public Class WindowLogIn

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Try

            ' If navigation cannot start, a message box shows the error instead of letting the
            ' exception propagate.
            WebBrowserLoginIn.Navigate(RalveVioModule.URL_RalveVio_Login)


        Catch ex As Exception

            MessageBox.Show("windowLogIn Window_Loaded fout:" & Environment.NewLine & Environment.NewLine & ex.Message, ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
    End Sub

    Private Sub WebBrowserLoginIn_Navigated(sender As Object, e As NavigationEventArgs) Handles WebBrowserLoginIn.Navigated
        HideScriptErrors(WebBrowserLoginIn, True) 'Script errors verbergen
    End Sub
    Private Sub HideScriptErrors(ByVal wb As WebBrowser, ByVal Hide As Boolean)
        Try
            ' Reflection reaches the control's private COM browser field; a missing field or value
            ' leaves the settings unchanged.
            Dim fiComWebBrowser As System.Reflection.FieldInfo = GetType(WebBrowser).GetField("_axIWebBrowser2", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
            If fiComWebBrowser Is Nothing Then Return
            Dim objComWebBrowser As Object = fiComWebBrowser.GetValue(wb)
            If objComWebBrowser Is Nothing Then Return
            ' Late-bound set of Silent to Hide; any exception is ignored below, so script errors
            ' may still appear.
            objComWebBrowser.[GetType]().InvokeMember("Silent", System.Reflection.BindingFlags.SetProperty, Nothing, objComWebBrowser, New Object() {Hide})
        Catch ex As Exception
            'Errors negeren
        End Try
    End Sub
End Class
