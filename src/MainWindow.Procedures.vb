' Loads the ribbon, toolbar and status-bar icons at sizes matched to the display scale, keeps the
' save commands and browser status in step with the selected tab, and updates the back/forward
' buttons, status text and progress bar after each navigation of either the WebView2 control or
' the older WPF WebBrowser control. SetToolBarButtonsSize fills the four image-size fields that
' every icon path in it is built from, so the window must be connected to a presentation source
' first. Helpers provide a nested-frame message pump, a dispatcher-marshalled progress update, API
' error-code text, a default-browser lookup and a Base64 SHA-256 hash.
#Region "Imports"

Imports System
Imports System.Data

Imports System.IO
Imports System.IO.File
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Navigation
Imports System.Windows.Shapes
Imports System.Windows.Media.Imaging
Imports System.Drawing.Printing
Imports System.Text
Imports System.Security.Cryptography
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Runtime.Remoting.Contexts
Imports System.Windows.Documents.FixedPage
Imports System.Diagnostics
Imports System.Windows.Threading
Imports Microsoft.Web.WebView2.Core

#End Region

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Procedures"
    ''' <summary>
    ''' Picks one of three icon size sets from the horizontal device scale factor, then builds each
    ''' icon path as Images/&lt;name&gt;_&lt;size&gt;.png, so an image file must exist for every
    ''' size a set names. For example, at 150% scaling M11 is 1.5, which gives 16/32/48/64 for
    ''' extra-small/small/large/extra-large and a floppy_disk_48.png large save icon.
    ''' </summary>
    Private Sub SetToolBarButtonsSize()
        Try

            ' FromVisual returns Nothing until the window is part of a presentation tree. The
            ' resulting exception is swallowed by the Catch and no icon is set, so call this after
            ' the window has been loaded.
            Dim source As System.Windows.PresentationSource = PresentationSource.FromVisual(Me)
            Dim dpiTransform As System.Windows.Media.Matrix = source.CompositionTarget.TransformToDevice

            ' Thresholds are tested from high to low, so a 2.0 scale (200%) takes the 32/48/64/64
            ' set and not the 1.5 one. Scales below 1.5, such as 1.25, fall through to the
            ' 16/16/32/48 set.
            If dpiTransform.M11 >= 2.0 Then
                m_strExtraSmallImageSource = "32"
                m_strSmallImageSource = "48"
                m_strLargeImageSource = "64"
                m_strExtraLargeImageSource = "64"
                IsHighDPI = True
            ElseIf dpiTransform.M11 >= 1.5 Then
                m_strExtraSmallImageSource = "16"
                m_strSmallImageSource = "32"
                m_strLargeImageSource = "48"
                m_strExtraLargeImageSource = "64"
                IsHighDPI = True
            Else
                ' This branch does not assign IsHighDPI, so it keeps whatever value it had before.
                m_strExtraSmallImageSource = "16"
                m_strSmallImageSource = "16"
                m_strLargeImageSource = "32"
                m_strExtraLargeImageSource = "48"
            End If

            'ApplicationMenu
            RibbonApplicationMenu_About.SmallImageSource = New BitmapImage(New Uri("Images/document_information_" + m_strSmallImageSource + ".png", UriKind.Relative))
            RibbonApplicationMenu_Close.SmallImageSource = New BitmapImage(New Uri("Images/windows_close_" + m_strSmallImageSource + ".png", UriKind.Relative))

            ' Application menu items take the large set, one step above the small set used by the
            ' About and Close entries.
            RibbonApplicationMenuMenuItem_WebSite_Open.ImageSource = (New BitmapImage(New Uri("Images/window_earth_" + m_strLargeImageSource + ".png", UriKind.Relative)))
            RibbonApplicationMenuMenuItem_WebSite_LogIn.ImageSource = (New BitmapImage(New Uri("Images/window_key_" + m_strLargeImageSource + ".png", UriKind.Relative)))
            RibbonApplicationMenuMenuItem_Save.ImageSource = (New BitmapImage(New Uri("Images/floppy_disk_" + m_strLargeImageSource + ".png", UriKind.Relative)))
            RibbonApplicationMenuMenuItem_Setting.ImageSource = (New BitmapImage(New Uri("Images/ralveVio_" + m_strLargeImageSource + ".png", UriKind.Relative)))
            RibbonApplicationMenuMenuItem_PDF.ImageSource = (New BitmapImage(New Uri("Images/pdf_" + m_strLargeImageSource + ".png", UriKind.Relative)))


            ' Help
            With cmdHelp
                .SmallImageSource = New BitmapImage(New Uri("Images/question_and_answer_" + m_strSmallImageSource + ".png", UriKind.Relative))
                .ToolTipTitle = "MeldaVik drasatra | dental Help"
                Dim strTemp As String = "Help informatie weergeven voor het werken met MeldaVik drasatra | dental."
                strTemp += Environment.NewLine
                strTemp += "Het direct doorschakelen naar de juiste pagina wordt niet door Microsoft ondersteund. Kies daarom In de introductiepagina van MeldaVik Help de link MeldaVik drasatra | dental."
                .ToolTipDescription = strTemp

                ' Both tooltip images use the extra-small set. At 200% scale that means 32-pixel
                ' files, while the button itself uses 48.
                .ToolTipImageSource = New BitmapImage(New Uri("Images/question_and_answer_" + m_strExtraSmallImageSource + ".png", UriKind.Relative))
                .ToolTipFooterImageSource = New BitmapImage(New Uri("Images/pdf_" + m_strExtraSmallImageSource + ".png", UriKind.Relative))
                .ToolTipFooterTitle = "Zie ook de PDF(via het uitklapbare menu linksboven) 'Document over drasatra | dental'"
            End With
            ' NormalScreen/ fullscreen
            cmdExpand.SmallImageSource = New BitmapImage(New Uri("Images/maximize_" + m_strLargeImageSource + ".png", UriKind.Relative))

            ' MainTabs
            'Tabpatient
            RibbonTab_Tab_Start_Group_Patient.LargeImageSource = New BitmapImage(New Uri("Images/users_family_" + m_strExtraLargeImageSource + ".png", UriKind.Relative))
            RibbonTab_Tab_Start_Group_Patient.SmallImageSource = New BitmapImage(New Uri("Images/users_family_" + m_strLargeImageSource + ".png", UriKind.Relative))

            ' The gender image uses the extra-large set, the same as the group's large image.
            RibbonTab_Tab_Start_Group_Patient_Image_Gender.Source = New BitmapImage(New Uri("Images/users_family_" + m_strExtraLargeImageSource + ".png", UriKind.Relative))

            'Tab_Start_Group_Save
            RibbonTab_Tab_Start_Group_Save.LargeImageSource = (New BitmapImage(New Uri("Images/floppy_disk_" + m_strLargeImageSource + ".png", UriKind.Relative)))
            RibbonTab_Tab_Start_Group_Save.SmallImageSource = (New BitmapImage(New Uri("Images/floppy_disk_" + m_strSmallImageSource + ".png", UriKind.Relative)))
            RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.LargeImageSource = (New BitmapImage(New Uri("Images/floppy_disk_" + m_strLargeImageSource + ".png", UriKind.Relative)))
            RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.SmallImageSource = (New BitmapImage(New Uri("Images/floppy_disk_" + m_strSmallImageSource + ".png", UriKind.Relative)))

            'Tab_Clipboard_Group_Clipboard
            RibbonTab_Tab_Clipboard_Group_Clipboard_RibbonButton_Clipboard.LargeImageSource = New BitmapImage(New Uri("Images/clipboard_empty_" + m_strLargeImageSource + ".png", UriKind.Relative))
            RibbonTab_Tab_Clipboard_Group_Clipboard_RibbonButton_Clipboard.SmallImageSource = New BitmapImage(New Uri("Images/clipboard_empty_" + m_strSmallImageSource + ".png", UriKind.Relative))
            'Tab_MedicalOverview_Group_Send
            imgTab_ShowPatient_Single.Source = (New BitmapImage(New Uri("Images/window_explorer_" + m_strLargeImageSource + ".png", UriKind.Relative)))
            'Tab_Prescription_Group_Prescription PDF
            imgTab_Drasatra.Source = (New BitmapImage(New Uri("Images/ralveVio_" + m_strLargeImageSource + ".png", UriKind.Relative)))

            'Tab_Prescription_Group_Send
            imgSendMail.Source = (New BitmapImage(New Uri("Images/mail_forward_" + m_strExtraLargeImageSource + ".png", UriKind.Relative)))
            imgSendMail_Serial.Source = (New BitmapImage(New Uri("Images/mail_forward_" + m_strExtraLargeImageSource + ".png", UriKind.Relative)))

            'Website
            'Tabsite
            ' Page left right
            imgRefreshPatient.Source = (New BitmapImage(New Uri("Images/refresh_" + m_strSmallImageSource + ".png", UriKind.Relative)))
            imgRefreshWebsite.Source = (New BitmapImage(New Uri("Images/refresh_" + m_strSmallImageSource + ".png", UriKind.Relative)))

            imgPrevious.Source = (New BitmapImage(New Uri("Images/navigate_left_" + m_strSmallImageSource + ".png", UriKind.Relative)))
            imgNext.Source = (New BitmapImage(New Uri("Images/navigate_right_" + m_strSmallImageSource + ".png", UriKind.Relative)))

            'Statusbar
            imgStatusbar_CurrentStatus.Source = (New BitmapImage(New Uri("Images/document_information_" + m_strExtraSmallImageSource + ".png", UriKind.Relative)))
            ' MaxHeight fixes the display size at 16 units whichever file size was loaded, so the
            ' larger high-DPI files do not make the status bar taller.
            imgStatusbar_CurrentStatus.MaxHeight = 16
            ' Summary = status/ error
            imgStatusbar_BrowserStatus.Source = (New BitmapImage(New Uri("Images/window_explorer_" + m_strExtraSmallImageSource + ".png", UriKind.Relative)))

            imgStatusbar_BrowserStatus.MaxHeight = 16

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Lets queued dispatcher work run from inside a running handler. A nested DispatcherFrame is
    ''' pushed and a Background-priority callback ends it, so rendering and input queued at higher
    ''' priorities are processed before PushFrame returns. Other handlers can re-enter during this
    ''' call.
    ''' </summary>
    Public Sub DoEvents()
        Try
            Dim frame = New DispatcherFrame()
            ' The frame is passed as the callback argument so that ExitFrame stops exactly this
            ' frame. BeginInvoke only queues the callback and does not wait for it.
            Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrame), frame)
            Dispatcher.PushFrame(frame)
        Catch ex As Exception
        End Try
    End Sub
    Public Function ExitFrame(ByVal f As Object) As Object
        Try
            ' Setting Continue to False makes the PushFrame loop in DoEvents return once this
            ' callback finishes. A non-frame argument throws, and the Catch returns Nothing
            ' without ending any frame.
            CType(f, DispatcherFrame).Continue = False
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets the progress bar value by calling ProgressBar.SetValue through the window's dispatcher
    ''' at Background priority, so it can be called from a worker thread. Invoke blocks until the
    ''' value is applied. Values above Maximum wrap to Minimum: with a 0-100 range, 120 becomes 0
    ''' and 100 is kept.
    ''' </summary>
    Friend Sub UpdateProgressBar(value As Double)
        Try
            If value > ProgressBar.Maximum Then
                value = ProgressBar.Minimum
            End If

            Dim d As UpdateProgressBarDelegate
            d = New UpdateProgressBarDelegate(AddressOf ProgressBar.SetValue)
            ' The arguments after the priority are forwarded to SetValue in order: the dependency
            ' property first, then the new value.
            Me.Dispatcher.Invoke(d, DispatcherPriority.Background, ProgressBar.ValueProperty, value)

        Catch ex As Exception
            ' A failure is shown to the user in a message box and is not rethrown.
            MessageBox.Show("UpdateProgressBar fout" + Environment.NewLine + ex.Message, ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Translates a service API result code into a Dutch user message by matching the whole code
    ''' string. A code that is not listed is returned unchanged, so a non-empty code never yields an
    ''' empty result. Being Shared, it needs no window instance.
    ''' </summary>
    Public Shared Function GetErrorDescription(ApiCode As String) As String
        Dim oReturnError As String
        Select Case ApiCode
            Case "Token.Missing" : oReturnError = "Token onbreekt"
            Case "Practice.Missing" : oReturnError = "Praktijk AGB ontbreekt"
            Case "CareProfessional.Missing" : oReturnError = "Behandelaar ID ontbreekt"
            Case "Patient.Missing" : oReturnError = "Patiënt ID onbreekt"
            Case "Missing.Parameters" : oReturnError = "Parameters niet volledig of ontbrekend"
            Case "Token.Expired" : oReturnError = "Token niet meer geldig"
            Case "ClientKey.NoAccess" : oReturnError = "Toegangscode niet geldig"
            Case "Practice.NotFound" : oReturnError = "Praktijk niet gevonden"
            Case "Practice.Exists" : oReturnError = "Praktijk AGB bestaat al"
            Case "Practice.NotAdded" : oReturnError = "Praktijk niet toegevoegd"
            Case "Practice.Duplicate" : oReturnError = "Praktijk duplicaat"
            Case "CareProfessional.NotFound" : oReturnError = "Behandelaar niet gevonden"
            Case "CareProfessional.NotAdded" : oReturnError = "Behandelaar niet toegevoegd"
            Case "CareProfessional.Exists" : oReturnError = "Behandelaar bestaat al"
            Case "CareProfessional.NoSpecialty" : oReturnError = "Behandelaar geen beroepsaanduiding"
            Case "Customer.NotFound" : oReturnError = "Klant niet gevonden"
            Case "Customer.NotAdded" : oReturnError = "Klant niet toegevoegd"
            Case "Customer.Duplicate" : oReturnError = "Klant bestaat al"
            Case "Subscription.NotFound" : oReturnError = "Abonnement niet gevonden"
            Case "Subscription.Expired" : oReturnError = "Abonnement verlopen"
            Case "Subscription.NoInfo" : oReturnError = "Abonnement heeft geen geldige datum"
            Case "Subscription.NotPaid" : oReturnError = "Abonnement niet betaald"
            Case "Patient.NotFound" : oReturnError = "Patiënt niet gevonden"
            Case "Patient.Exists" : oReturnError = "Patiënt bestaat al"
            Case "Patient.NotAdded" : oReturnError = "Patiënt niet toegevoegd"
            Case "Unexpected.Error" : oReturnError = "Onbeplaade fout. Contact drasatra | dental via e-mail"
            ' OK maps to itself, so callers can compare the result with "OK" just as they would
            ' the raw code.
            Case "OK" : oReturnError = "OK"
            Case Else : oReturnError = ApiCode
        End Select
        Return oReturnError
    End Function
    ''' <summary>
    ''' Finds the user's default browser executable. It reads the ProgId chosen for .htm files under
    ''' the current user's UserChoice key, then the default value of that ProgId's
    ''' shell\open\command in HKEY_CLASSES_ROOT. If that fails it tries the HTTP protocol's open
    ''' command, and if both fail it returns an error description instead of a path, so callers
    ''' cannot assume the result is a file.
    ''' </summary>
    Friend Function GetDefaultBrowser() As String
        Dim strDefaultBrowser As String = String.Empty
        ' A single double-quote character; removing it leaves the command line unquoted.
        Dim strIdentifier As String = """"
        Dim regKey As Microsoft.Win32.RegistryKey = Nothing

        Try
            ' A missing key or value here gives Nothing and then a NullReferenceException, which
            ' sends control to the HTTP fallback in the Catch.
            Dim regDefault As String = CType(Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\.htm\UserChoice", False).GetValue("ProgId"), String)
            ' The command is lowercased, unquoted and cut just after its last ".exe". For example,
            ' "c:\apps\browser.exe" --flag "%1" becomes c:\apps\browser.exe --flag %1 and then
            ' c:\apps\browser.exe. A value that already ends in exe is left as it is.
            regKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(regDefault & "\shell\open\command", False)

            'get default browser path & filename
            strDefaultBrowser = regKey.GetValue(Nothing).ToString.ToLower.Replace(strIdentifier & "", "")

            'just wanted the path\filename.exe
            If Not strDefaultBrowser.EndsWith("exe") Then strDefaultBrowser = strDefaultBrowser.Substring(0, strDefaultBrowser.LastIndexOf(".exe") + 4)

        Catch ex As Exception
            ' The message is built before the fallback runs, so it can be returned if the fallback
            ' also fails. It names the exception type, the failing method and this window's type.
            Dim strError As String = String.Format("ERROR: An exception of type: {0} occurred in method: {1} in the following module: {2}", ex.GetType(), ex.TargetSite, Me.GetType())

            Try
                ' The fallback reads the HTTP protocol handler's open command and trims it to the
                ' executable in the same way.
                regKey = My.Computer.Registry.ClassesRoot.OpenSubKey("HTTP\shell\open\command", False)
                strDefaultBrowser = regKey.GetValue(Nothing).ToString.ToLower.Replace(strIdentifier, "")
                If Not strDefaultBrowser.EndsWith("exe") Then strDefaultBrowser = strDefaultBrowser.Substring(0, strDefaultBrowser.LastIndexOf(".exe") + 4)
            Catch
                ' Both lookups failed, so the caller receives the error text in place of a path.
                strDefaultBrowser = strError
            End Try
        Finally
            'cleanup
            If regKey IsNot Nothing Then regKey.Close()
        End Try
        Return strDefaultBrowser
    End Function
    ''' <summary>
    ''' Hashes the UTF-8 bytes of the text with SHA-256 and returns the 32-byte digest as
    ''' single-line Base64, which is always 44 characters ending in one '='. Because the result is
    ''' Base64 and not hex, it only matches values encoded the same way. Passing Nothing makes
    ''' GetBytes throw, and nothing here catches that.
    ''' </summary>
    Friend Function EncodeSHA256(strToHash As String) As String
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(strToHash)
        Return Convert.ToBase64String(SHA256.Create().ComputeHash(bytes), Base64FormattingOptions.None)
    End Function


    ''' <summary>
    ''' Keeps the ribbon's save commands and the status-bar browser indicator in step with the
    ''' selected tab. The indicator is hidden first and only shown again on tab 1 when the website
    ''' is already visible. Any tab other than 0 and 1 leaves the save commands unchanged.
    ''' </summary>
    Private Sub TabControl_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        lblStatusBar_Browser.Visibility = Windows.Visibility.Hidden
        imgStatusbar_BrowserStatus.Visibility = Windows.Visibility.Hidden

        Select Case tabControlRalveVio.SelectedIndex
            Case 0
                ' Patient /notitie
                RibbonApplicationMenuMenuItem_Save.IsEnabled = m_bIsSaved
                RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.IsEnabled = m_bIsSaved
                RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.Visibility = Windows.Visibility.Visible
                RibbonTab_Tab_Start_Group_Save.Visibility = Windows.Visibility.Visible
            ' Tab 1 is the website, so both save entries are disabled there.
            Case 1
                ' QuickBrowingBack
                RibbonApplicationMenuMenuItem_Save.IsEnabled = False

                RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.IsEnabled = False
                ' If the website is not yet visible, ShowWebsite(False) is called. Otherwise the
                ' browser label and icon that were hidden above are shown again.
                If Not m_bWebSiteVisible Then
                    ShowWebsite(False)
                Else
                    lblStatusBar_Browser.Visibility = Windows.Visibility.Visible
                    imgStatusbar_BrowserStatus.Visibility = Windows.Visibility.Visible
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Handles completion of a WebView2 navigation, whatever the outcome. It enables back/forward
    ''' from the control's history and chooses the status text from IsSuccess. In Finally it
    ''' restores the arrow cursor and resets the progress bar and status styling, so a busy state is
    ''' cleared even when the handler throws.
    ''' </summary>
    Private Sub WebBrowserRalveVio_NavigationCompleted(ByVal sender As Object, ByVal e As CoreWebView2NavigationCompletedEventArgs) Handles WebBrowserRalveVio.NavigationCompleted
        'Navigation has either Succeeded or Failed
        Try
            If WebBrowserRalveVio.CanGoBack() = True Then
                btnPrevious.IsEnabled = True
            Else
                btnPrevious.IsEnabled = False
            End If
            ' Both buttons are made visible after each navigation, whether or not they are
            ' enabled.
            btnPrevious.Visibility = Windows.Visibility.Visible

            If WebBrowserRalveVio.CanGoForward() = True Then
                btnNext.IsEnabled = True
            Else
                btnNext.IsEnabled = False
            End If
            btnNext.Visibility = Windows.Visibility.Visible

            If e.IsSuccess Then
                lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental"
            Else
                lblStatusBarAccesstext.Content = "Verbinden met de website van drasatra | dental. Navigatie niet gelukt"
            End If


        Catch ex As Exception
            lblStatusBarAccesstext.Content = "Verbinden met de website van drasatra | dental. Navigatie niet gelukt"
        Finally
            Mouse.OverrideCursor = Cursors.Arrow
            ' Hidden, not Collapsed, so the bar keeps its layout slot.
            ProgressBar.Visibility = Visibility.Hidden
            ' Setting Width to 0 and IsIndeterminate to False stops the marquee animation and
            ' shrinks the bar, in addition to hiding it.
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            ' The status text goes back to black at normal weight, undoing any other colour or
            ' weight set earlier.
            lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Black)
            lblStatusBarAccesstext.FontWeight = FontWeights.Normal
        End Try
    End Sub
    ''' <summary>
    ''' Handles the older WPF WebBrowser control's Navigated event. It updates back/forward from
    ''' that control's history, then uses the path of the new URI to choose the status text and
    ''' whether HideScriptErrors gets True or False. Unlike the WebView2 handler, it leaves the
    ''' cursor and the status styling alone.
    ''' </summary>
    Private Sub WebBrowserRalveVioOud_Navigated(ByVal sender As Object, ByVal e As System.Windows.Navigation.NavigationEventArgs) Handles WebBrowserRalveVioOud.Navigated
        If WebBrowserRalveVioOud.CanGoBack() = True Then
            btnPrevious.IsEnabled = True
        Else
            btnPrevious.IsEnabled = False
        End If

        If WebBrowserRalveVioOud.CanGoForward() = True Then
            btnNext.IsEnabled = True
        Else
            btnNext.IsEnabled = False
        End If

        ' User is already logged in
        If e.Uri.LocalPath = "/logon" Then
            ' Branches are tested in order and the first match wins: login paths first, then
            ' specific application pages, then a general prefix test. A path containing "/login"
            ' is therefore never handled as an application page. This check and the two equality
            ' checks near the end need the whole path to match; the others match anywhere in it.
            HideScriptErrors(WebBrowserRalveVioOud, False)
            lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental... Login"
        ElseIf InStr(e.Uri.LocalPath, "/login") <> 0 Then
            ' InStr returns 0 when the text is absent, so "<> 0" means the path contains it. The
            ' "/login" and "/LogIn" branches pass different values to HideScriptErrors.
            HideScriptErrors(WebBrowserRalveVioOud, False)
            lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental... login"
        ElseIf InStr(e.Uri.LocalPath, "/LogIn") <> 0 Then
            HideScriptErrors(WebBrowserRalveVioOud, True)
            lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental"

        ElseIf InStr(e.Uri.LocalPath, "/meldavik/home") <> 0 Then
            ' Every application-page branch from here down passes True and sets the same connected
            ' text as the general prefix test at the end.
            HideScriptErrors(WebBrowserRalveVioOud, True)
            lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental"
        ElseIf InStr(e.Uri.LocalPath, "/meldavik/mticheck") <> 0 Then
            HideScriptErrors(WebBrowserRalveVioOud, True)
            lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental"
        ElseIf InStr(e.Uri.LocalPath, "meldavik/medicaloverview") <> 0 Then
            HideScriptErrors(WebBrowserRalveVioOud, True)
            lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental"
        ElseIf InStr(e.Uri.LocalPath, "/meldavik/prescription") <> 0 Then
            HideScriptErrors(WebBrowserRalveVioOud, True)
            lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental"
        ElseIf e.Uri.LocalPath = "/meldavik/anamnese" Then
            HideScriptErrors(WebBrowserRalveVioOud, True)
            lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental"
        ElseIf e.Uri.LocalPath = "/meldavik/sso" Then
            HideScriptErrors(WebBrowserRalveVioOud, True)
            lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental"
        ElseIf InStr(e.Uri.LocalPath, "/meldavik/activity") <> 0 Then
            HideScriptErrors(WebBrowserRalveVioOud, True)
            lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental"
        ElseIf InStr(e.Uri.LocalPath, "/meldavik/") <> 0 Then
            HideScriptErrors(WebBrowserRalveVioOud, True)
            lblStatusBarAccesstext.Content = "Verbonden met de website van drasatra | dental"
        Else
            ' Any path matched by no branch gets the still-opening text, and HideScriptErrors gets
            ' False.
            lblStatusBarAccesstext.Content = "Verbinden met de website van drasatra | dental: aan het openen..."
            HideScriptErrors(WebBrowserRalveVioOud, False)
        End If

        ' The progress bar is hidden and reset after every navigation, whichever branch ran.
        ProgressBar.Visibility = Visibility.Hidden
        ProgressBar.Width = 0
        ProgressBar.IsIndeterminate = False

    End Sub

    ''' <summary>
    ''' The page has been clicked, so the hint to click it first before printing has done its work.
    ''' </summary>
    Private Sub WebBrowserRalveVio_MouseDown(sender As Object, e As MouseButtonEventArgs)
        lblClickFirst.Visibility = Windows.Visibility.Hidden
    End Sub

#End Region
End Class
