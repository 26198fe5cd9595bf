' Opens the practice-admin single sign-on page for the current patient, either in an external
' browser or inside the window's tab control. ShowWebsite builds the query string from
' CurrentPatient. It then tries the WebView2 control, first with a user data folder under
' UserProfile_AppData_Directory_Temp and then with one under ApplicationData. If both fail it
' tries the older embedded browser control, and after that Edge via a protocol launch or the
' default browser. The shared flags m_bWebView2Active, m_bWebView2Loaded and m_bWebSiteVisible
' record which path succeeded. Both Finally blocks read m_bWebView2Active to decide whether to
' clear the wait cursor and progress bar here or leave them as they are.
Imports System.IO
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports Microsoft.Web.WebView2.Core
Imports System.Windows.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization
Imports System.Net.Http
Imports Microsoft.Web.WebView2
Imports Microsoft.Web.WebView2.Wpf
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Imaging

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Async Sub, so callers cannot await it and every error is handled inside. When bDelay is True
    ''' it waits one second at the start; when False, a half-second wait comes later, just before
    ''' the embedded attempt, so the embedded path waits exactly once per call.
    ''' </summary>
    Private Async Sub ShowWebsite(ByVal bDelay As Boolean)
        ' The wait cursor is set before any delay so it shows during the pause. Only a Finally
        ' block that sees m_bWebView2Active as False puts the arrow back.
        Mouse.OverrideCursor = Cursors.Wait
        Try
            If bDelay = True Then
                Await Task.Delay(1000)
            End If
            ' Resetting the flag first means any exception before the WebView2 attempt leaves it
            ' False. The Finally blocks then restore the cursor and hide the progress bar.
            m_bWebView2Active = False
            ProgressBar.Width = 150
            ProgressBar.Visibility = Visibility.Visible
            ProgressBar.Width = 150
            ProgressBar.IsIndeterminate = True
            lblStatusBar_Browser.Visibility = Visibility.Visible
            lblStatusBar_Browser.Content = "Browser: openen..."
            ' The image path is built from m_strExtraSmallImageSource. For example, if it holds
            ' "16", the relative resource is Images/window_explorer_16.png. The same pattern picks
            ' the edge_ and explorer_ images below.
            imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/window_explorer_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
            imgStatusbar_BrowserStatus.Visibility = Visibility.Visible

            ' Both embedded browsers stay hidden until one of them has been given the new address,
            ' so no earlier page shows while the new one is prepared.
            WebBrowserRalveVio.Visibility = Visibility.Hidden

            WebBrowserRalveVioOud.Visibility = Visibility.Hidden

            lblStatusBarAccesstext.Content = "Verbinden met de website van drasatra | dental: openen van de website..."
            ' strWWW starts as Nothing; VB string concatenation treats Nothing as empty, so the
            ' first & yields just the base URL.
            Dim strWWW As String = Nothing

            ' The finished address has the form base +
            ' "/meldavik/sso?practiceAgb=..&careProfessionalId=..&patientId=..&token=..", with
            ' each value taken as CurrentPatient holds it.
            strWWW = strWWW & URL_RalveVio_PracticeAdmin & "/meldavik/sso?"
            strWWW = strWWW & "practiceAgb=" & CurrentPatient.PracticeAgb
            strWWW = strWWW & "&careProfessionalId=" & CurrentPatient.CareProfessional_ID
            ' Switches the tab control to its second tab (index 1) before either display path
            ' runs.
            tabControlRalveVio.SelectedIndex = 1

            ' patientId takes BsnHashedURL when that is non-empty, otherwise PatientNr. For
            ' example, BsnHashedURL "" and PatientNr 123 give "&patientId=123".
            If CurrentPatient.BsnHashedURL = "" Then
                strWWW = strWWW & "&patientId=" & CurrentPatient.PatientNr
            Else
                strWWW = strWWW & "&patientId=" & CurrentPatient.BsnHashedURL
            End If
            strWWW = strWWW & "&token=" & CurrentPatient.Token

            ' External path: the page opens in the default browser and GoTo eindezin jumps past
            ' the whole inner Try, its Finally included. The outer Finally still runs and, since
            ' m_bWebView2Active is False, restores the cursor and hides the progress bar.
            If OpenInSeparateWindow = True Then
                lblClickFirst.Content = "De website wordt in een apart venster getoond." & System.Environment.NewLine & "Dit kan worden aangepast via menu 'URL website drasatra | dental', vink 'Open de website van drasatra | dental in een apart venster'."
                lblClickFirst.HorizontalContentAlignment = HorizontalAlignment.Center
                lblClickFirst.VerticalAlignment = VerticalAlignment.Center

                ' Each refresh button is hidden, its margin zeroed and then set against the tab
                ' control's left or right margin plus padding, then laid out, redrawn and shown
                ' again. The fallback path below repeats this sequence.
                btnRefresh.Visibility = Visibility.Hidden
                btnRefresh.Margin = New Thickness(0, 0, 0, 0)
                btnRefresh.Margin = New Thickness(tabControlRalveVio.Margin.Left + tabControlRalveVio.Padding.Left, 6, 0, 0)
                btnRefresh.UpdateLayout()
                btnRefresh.InvalidateVisual()
                btnRefresh.Visibility = Visibility.Visible
                btnRefreshWebsite.Visibility = Visibility.Hidden
                btnRefreshWebsite.Margin = New Thickness(0, 0, 0, 0)
                btnRefreshWebsite.Margin = New Thickness(0, 6, tabControlRalveVio.Margin.Right + tabControlRalveVio.Padding.Right, 0)
                btnRefreshWebsite.UpdateLayout()
                btnRefreshWebsite.InvalidateVisual()
                btnRefreshWebsite.Visibility = Visibility.Visible

                btnPrevious.Visibility = Visibility.Hidden
                btnNext.Visibility = Visibility.Hidden

                ' The GetDefaultBrowser result becomes the executable to start, with the address
                ' as its only argument. Disposing the Process object afterwards releases its
                ' handle but leaves the browser running.
                Dim webPage As New Process()
                Dim BrowserClient = GetDefaultBrowser()

                lblStatusBar_Browser.Content = "Eigen browser: " & BrowserClient
                imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/window_explorer_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                webPage.StartInfo.FileName = BrowserClient
                webPage.StartInfo.Arguments = strWWW ' the page you want to open or link
                webPage.Start()
                webPage.Dispose()
                GoTo eindezin
            Else
                ' Embedded path: the refresh buttons get fixed margins of 96 on the left and 102
                ' on the right instead of values taken from the tab control.
                btnRefresh.Visibility = Visibility.Hidden
                btnRefresh.Margin = New Thickness(96, 6, 0, 0)
                btnRefresh.UpdateLayout()
                btnRefresh.InvalidateVisual()
                btnRefresh.Visibility = Visibility.Visible
                btnRefreshWebsite.Visibility = Visibility.Hidden
                btnRefreshWebsite.Margin = New Thickness(0, 6, 102, 0)
                btnRefreshWebsite.UpdateLayout()
                btnRefreshWebsite.InvalidateVisual()
                btnRefreshWebsite.Visibility = Visibility.Visible
            End If

            Try
                lblClickFirst.Content = "Openen van de website van drasatra | dental..."
                lblStatusBarAccesstext.Content = "Verbinden met de website van drasatra | dental: openen van de website van drasatra | dental... gereed. Wachten op reactie..."
                ' The GoTo targets are labels inside this Try. urlleeg shows the empty-URL text in
                ' the panel, while overslaan also shows a message box first.
                If strWWW = "" Then

                    GoTo urlleeg
                End If
                ' The half-second pause is taken only when the one-second pause at the start was
                ' skipped.
                If bDelay = False Then
                    Await Task.Delay(500)
                End If

                If strWWW = "" Then

                    GoTo overslaan
                End If
                Dim bFailed As Boolean = False
                ' Set before the WebView2 attempts so that both Finally blocks see it. It is reset
                ' to False when every WebView2 initialisation fails or a later step throws.
                m_bWebView2Active = True
                ' An already initialised CoreWebView2 is reused only when m_bWebView2Loaded is
                ' also True. Otherwise bFailed sends control into the initialisation attempts.
                If WebBrowserRalveVio.CoreWebView2 Is Nothing Then
                    bFailed = True
                ElseIf m_bWebView2Loaded = False Then
                    bFailed = True
                Else
                    lblStatusBar_Browser.Content = "Browser Edge"
                    imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/edge_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                End If
                ' Two initialisation attempts follow, each with its own user data folder.
                ' Directory.CreateDirectory returns the existing folder when it is already there,
                ' and any exception in an attempt simply moves on to the next one.
                If bFailed = True Then
                    bFailed = False
                    Try

                        Dim directoryInfo As DirectoryInfo = Directory.CreateDirectory(UserProfile_AppData_Directory_Temp)
                        Dim webViewEnvironment = Await CoreWebView2Environment.CreateAsync(userDataFolder:=directoryInfo.FullName)
                        Await WebBrowserRalveVio.EnsureCoreWebView2Async(webViewEnvironment)
                        lblStatusBar_Browser.Content = "Browser Edge"
                        imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/edge_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                    Catch ex As Exception
                        bFailed = True
                    End Try
                    If bFailed = True Then
                        bFailed = False
                        Try
                            ' The second user data folder lies under the roaming ApplicationData
                            ' folder, used when the first folder or environment could not be set
                            ' up.
                            Dim directoryInfo As DirectoryInfo = Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MeldaVik\Database Test\Temp\"))
                            Dim webViewEnvironment = Await CoreWebView2Environment.CreateAsync(userDataFolder:=directoryInfo.FullName)
                            Await WebBrowserRalveVio.EnsureCoreWebView2Async(webViewEnvironment)
                            lblStatusBar_Browser.Content = "Browser Edge 2"
                            imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/edge_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                        Catch ex As Exception
                            bFailed = True
                        End Try
                    End If

                End If
                ' With both WebView2 attempts failed, the older WebBrowser control is tried.
                ' m_bWebView2Active is cleared first, so the back/forward update below reads this
                ' control and the Finally blocks restore the cursor.
                If bFailed = True Then
                    m_bWebView2Active = False
                    bFailed = False
                    Try
                        WebBrowserRalveVioOud.Visibility = Visibility.Hidden
                        lblClickFirst.Visibility = Visibility.Hidden

                        ' New Uri throws on a malformed address. That lands in the Catch, which
                        ' sets bFailed and leads to the external-launch fallback.
                        WebBrowserRalveVioOud.Navigate(New Uri(strWWW))
                        WebBrowserRalveVioOud.Visibility = Visibility.Visible
                        m_bWebSiteVisible = True

                        lblStatusBar_Browser.Content = "Browser explorer"
                        ' The status text notes a possible scaling problem when IsHighDPI is True.
                        If IsHighDPI = True Then
                            lblStatusBar_Browser.Content = "Browser explorer met (mogelijk) schalingsprobleem"
                        Else
                            lblStatusBar_Browser.Content = "Browser explorer"
                        End If
                        imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/explorer_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                    Catch ex As Exception
                        bFailed = True
                    End Try
                    ' Last fallback: the panel explains why the page opens elsewhere, the buttons
                    ' are repositioned as in the separate-window path, then Edge is launched by
                    ' protocol, and failing that the default browser.
                    If bFailed = True Then
                        bFailed = False
                        Dim strBoodschap As String = String.Empty


                        lblClickFirst.Visibility = Visibility.Visible

                        strBoodschap = strBoodschap & "De geïnstalleerde versie van de Edge-browser runtime is niet geschikt voor het tonen van gegevens binnnen het MeldaVik formulier." & System.Environment.NewLine & System.Environment.NewLine
                        strBoodschap = strBoodschap & "Installeer de laatste versie van de Edge runtime om een betere gebruikerservaring te hebben." & System.Environment.NewLine & System.Environment.NewLine
                        strBoodschap = strBoodschap & "De standaard browser wordt nu geopend."
                        lblClickFirst.Content = strBoodschap
                        lblStatusBar_Browser.Content = "Eigen browser openen..."

                        lblClickFirst.Visibility = Visibility.Visible
                        btnRefresh.Visibility = Visibility.Hidden
                        btnRefresh.Margin = New Thickness(0, 0, 0, 0)
                        btnRefresh.Margin = New Thickness(tabControlRalveVio.Margin.Left + tabControlRalveVio.Padding.Left, 6, 0, 0)
                        btnRefresh.UpdateLayout()
                        btnRefresh.InvalidateVisual()
                        btnRefresh.Visibility = Visibility.Visible
                        btnRefreshWebsite.Visibility = Visibility.Hidden
                        btnRefreshWebsite.Margin = New Thickness(0, 0, 0, 0)
                        btnRefreshWebsite.Margin = New Thickness(0, 6, tabControlRalveVio.Margin.Right + tabControlRalveVio.Padding.Right, 0)
                        btnRefreshWebsite.UpdateLayout()
                        btnRefreshWebsite.InvalidateVisual()

                        btnPrevious.Visibility = Visibility.Hidden
                        btnNext.Visibility = Visibility.Hidden

                        Try
                            ' The microsoft-edge: scheme makes the shell open the address in Edge.
                            ' The ?. guards against Process.Start returning Nothing when no new
                            ' process object is produced.
                            System.Diagnostics.Process.Start("microsoft-edge:" & strWWW)?.Dispose()
                            lblStatusBar_Browser.Content = "Edge in aparte browser"
                            imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/edge_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                        Catch ex As Exception
                            bFailed = True
                        End Try
                        ' The default browser is started only if the Edge launch threw. An
                        ' exception here is not caught locally and reaches the Catch of the inner
                        ' Try.
                        If bFailed = True Then
                            Dim webPage As New Process()
                            Dim BrowserClient = GetDefaultBrowser()

                            lblStatusBar_Browser.Content = "Eigen browser: " & BrowserClient
                            imgStatusbar_BrowserStatus.Source = New BitmapImage(New Uri("Images/window_explorer_" & m_strExtraSmallImageSource & ".png", UriKind.Relative))
                            webPage.StartInfo.FileName = BrowserClient
                            webPage.StartInfo.Arguments = strWWW ' the page you want to open or link
                            webPage.Start()
                            webPage.Dispose()
                        End If
                        ' The page is shown outside this window, so these flags end False.
                        m_bWebSiteVisible = False
                        m_bWebView2Loaded = False
                        ' Exit Sub still runs both Finally blocks. Because m_bWebView2Active is
                        ' False by now, they restore the arrow cursor and hide the progress bar.
                        ' When the old embedded browser shows the page, the navigation-button
                        ' update below runs instead.
                        Exit Sub
                    End If
                Else
                    ' Ready-WebView2 path: navigation starts and m_bWebView2Active stays True, so
                    ' both Finally blocks leave the wait cursor, progress bar and status text as
                    ' they are.
                    WebBrowserRalveVio.CoreWebView2.Navigate(strWWW)
                    lblClickFirst.Content = "Openen van de website van drasatra | dental......"
                    WebBrowserRalveVio.Visibility = Visibility.Visible
                    m_bWebSiteVisible = True
                    m_bWebView2Loaded = True
                    lblClickFirst.Visibility = Visibility.Hidden
                End If
                ' Back and forward are enabled from whichever control received the address. They
                ' reflect its history at this moment, right after the navigation call.
                If m_bWebView2Active = True Then
                    If WebBrowserRalveVio.CanGoBack Then
                        btnPrevious.IsEnabled = True
                    Else
                        btnPrevious.IsEnabled = False
                    End If
                    btnPrevious.Visibility = Visibility.Visible


                    If WebBrowserRalveVio.CanGoForward Then
                        btnNext.IsEnabled = True
                    Else
                        btnNext.IsEnabled = False
                    End If
                    ' The WebView2 branch reports that it is still waiting for a response, whereas
                    ' the old-browser branch below reports ready.
                    lblStatusBarAccesstext.Content = "Verbinden met de website van drasatra | dental: openen van de website van drasatra | dental... gereed. Wachten op reactie..."

                Else
                    If WebBrowserRalveVioOud.CanGoBack Then
                        btnPrevious.IsEnabled = True
                    Else
                        btnPrevious.IsEnabled = False
                    End If
                    btnPrevious.Visibility = Visibility.Visible

                    If WebBrowserRalveVioOud.CanGoForward Then
                        btnNext.IsEnabled = True
                    Else
                        btnNext.IsEnabled = False
                    End If
                    lblStatusBarAccesstext.Content = "Verbinden met de website van drasatra | dental. Gereed"
                End If
                btnNext.Visibility = Visibility.Visible
                m_bWebSiteVisible = True
                ' Skips both label blocks after a successful embedded display.
                GoTo eindekoekoek
overslaan:
                ' Reached only through GoTo overslaan. It shows a message box, then the empty-URL
                ' text, and clears all three flags so the Finally blocks restore the cursor.
                MsgBox("drasatra | dental heeft geen URL informatie retour gezonden." & System.Environment.NewLine & System.Environment.NewLine & "Neem contact op met systeembeheer om deze fout te beoordelen.", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")

                lblClickFirst.Content = "De URL van drasatra | dental is leeg."
                lblClickFirst.Foreground = New SolidColorBrush(Colors.Black)

                m_bWebSiteVisible = False
                m_bWebView2Loaded = False
                m_bWebView2Active = False
                GoTo eindekoekoek
urlleeg:
                ' Reached only through GoTo urlleeg. It shows the empty-URL text in the panel,
                ' hides both browsers and clears all three flags.
                lblClickFirst.Visibility = Visibility.Visible
                lblClickFirst.Content = "De URL van drasatra | dental is leeg."
                lblClickFirst.Foreground = New SolidColorBrush(Colors.Black)
                WebBrowserRalveVio.Visibility = Visibility.Hidden
                WebBrowserRalveVioOud.Visibility = Visibility.Hidden

                m_bWebSiteVisible = False
                m_bWebView2Active = False
                m_bWebView2Loaded = False

eindekoekoek:

            Catch ex As Exception
                ' No navigation is under way, so both Finally blocks must restore the cursor.
                m_bWebView2Active = False
                ' Shows the exception message in a message box and updates the status line.
                ' Falling out of the Catch then runs both Finally blocks with m_bWebView2Active
                ' False.
                MsgBox("ResetData_Patient ShowPien fout:" & System.Environment.NewLine & System.Environment.NewLine & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                lblStatusBarAccesstext.Content = "Verbinden met de website van drasatra | dental niet gelukt."
            Finally
                ' The inner Finally restores only the cursor; the progress bar and status styling
                ' are reset by the outer Finally.
                If m_bWebView2Active = False Then
                    Mouse.OverrideCursor = Cursors.Arrow
                End If
            End Try

eindezin:
            ' Reached after the inner Try finishes, or directly through GoTo eindezin from the
            ' separate-window path.
            btnRefreshWebsite.IsEnabled = True
        Catch ex As Exception
            ' Catches errors raised outside the inner Try. Examples are reading CurrentPatient
            ' while building the address, or starting the external browser in the separate-window
            ' path.
            lblStatusBarAccesstext.Content = "Verbinden met de website van drasatra | dental: openen van de website van drasatra | dental niet gelukt."
            lblClickFirst.Foreground = New SolidColorBrush(Colors.Black)
            MsgBox("btnInzien_Click fout:" & System.Environment.NewLine & System.Environment.NewLine & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        Finally
            ' While a WebView2 navigation is under way, the progress bar, wait cursor and status
            ' text are left as set here. In every other outcome they are reset to the idle state.
            If m_bWebView2Active = False Then
                lblStatusBarAccesstext.Content = "Verbinden met de website van drasatra | dental. Gereed"
                Mouse.OverrideCursor = Cursors.Arrow
                ProgressBar.Visibility = Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False
                lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Black)
                lblStatusBarAccesstext.FontWeight = FontWeights.Normal
            End If
        End Try
    End Sub
End Class
