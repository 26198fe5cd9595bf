' Code-behind for the main window: it restores the window from saved registry geometry, sets up
' the start screen, loads patients, and handles the ribbon and toolbar buttons for browsing,
' refreshing, saving and mailing. Startup runs in order: Initialized parses the command and
' restores the window, and then Loaded initialises the data and calls Show_Patients. The button
' handlers work on the shared CurrentPatienten collection that Show_Patients fills. Flags such as
' m_bOpenForCheckDate, m_bOpenFromTabPoint and m_bIsSaved are shared between these handlers, so
' setting one here changes how later handlers behave.
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Input
Imports QuareTix.Request

Partial Public Class MainWindow
    Inherits System.Windows.Window

    Private Sub MainWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized

        ' The window starts minimised so nothing flashes on screen before the saved geometry and
        ' mode are known. The final state is chosen near the end of this method.
        WindowState = WindowState.Minimized

        ' A command without "@" shows the startup label above the other content. A command
        ' containing "@" keeps the window minimised and sets check-date mode, and later steps then
        ' keep the window minimised.
        If Trim(My.Application.MijnCommand).IndexOf("@") = -1 Then
            lblStartUP.Visibility = Visibility.Visible
            System.Windows.Controls.Panel.SetZIndex(lblStartUP, 1)
        Else
            WindowState = WindowState.Minimized
            m_bOpenForCheckDate = True
        End If

        ' If the command cannot be parsed, the window closes at once. The flag is set first so
        ' that check-date behaviour also applies to anything that runs during the close.
        If Not ParseMijnCommand(False) Then
            m_bOpenForCheckDate = True
            Me.Close()
            Exit Sub
        End If
        lblStatusBar_Browser.Content = String.Empty
        lblStatusBar_Browser.Visibility = Visibility.Hidden
        imgStatusbar_BrowserStatus.Visibility = Visibility.Hidden
        ProgressBar.IsIndeterminate = True
        ProgressBar.Width = 150
        ProgressBar.Visibility = Visibility.Visible
        Mouse.OverrideCursor = Cursors.Wait

        ' Every patient view and the save controls begin hidden and disabled, and the save state
        ' is reset to not saved, until patients have been loaded.
        tabControlRalveVio.Visibility = Visibility.Hidden
        Tab_ShowPatient_Single.Visibility = Visibility.Hidden
        Tab_Website_Patient.Visibility = Visibility.Hidden
        GridWebsite_Patient.Visibility = Visibility.Hidden
        Grid_ShowPatient_Single.Visibility = Visibility.Hidden
        ProgressBar.Visibility = Visibility.Hidden
        ProgressBar.Width = 0
        ProgressBar.IsIndeterminate = False
        RibbonApplicationMenuMenuItem_Save.IsEnabled = False
        RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.IsEnabled = False
        m_bIsSaved = False
        RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.Label = SaveResult_NotSaved
        ProgressBar.Width = 0
        lblStatusBarAccesstext.Content = "Gereed"

        Try
            ' CreateSubKey opens the key under the current user's hive, or creates it if it is
            ' missing. A non-Nothing result means the registry is usable, and the key is then
            ' reopened for reading.
            If My.Computer.Registry.CurrentUser.CreateSubKey(RegistryPath & "RalveVio") IsNot Nothing Then
                ' Each value that is missing keeps its default of 0. A width or height of 0 skips
                ' the whole restore, so a first run keeps the default size and startup location.
                Dim Left As Double = 0
                Dim Top As Double = 0
                Dim Width As Double = 0
                Dim Height As Double = 0
                Dim subkey = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath & "RalveVio")
                If subkey.GetValue("IsMaximized") IsNot Nothing Then
                    m_bIsMaximized = CBool(subkey.GetValue("IsMaximized").ToString())
                End If
                If subkey.GetValue("Left") IsNot Nothing Then
                    Left = CDbl(subkey.GetValue("Left").ToString())
                End If
                If subkey.GetValue("Top") IsNot Nothing Then
                    Top = CDbl(subkey.GetValue("Top").ToString())
                End If
                If subkey.GetValue("Width") IsNot Nothing Then
                    Width = CDbl(subkey.GetValue("Width").ToString())
                End If
                If subkey.GetValue("Height") IsNot Nothing Then
                    Height = CDbl(subkey.GetValue("Height").ToString())
                End If
                If Width > 0 And Height > 0 Then
                    Dim bSetLeftTop As Boolean = False
                    ' The saved top-left corner must lie inside the virtual desktop that covers
                    ' all monitors, edges included. Otherwise the saved position is ignored
                    ' completely.
                    If Left >= SystemParameters.VirtualScreenLeft And Left <= (SystemParameters.VirtualScreenWidth + SystemParameters.VirtualScreenLeft) Then
                        If Top >= SystemParameters.VirtualScreenTop And Top <= (SystemParameters.VirtualScreenHeight + SystemParameters.VirtualScreenTop) Then
                            ' The width is clipped so the window ends at the right edge of the
                            ' desktop. For example, with a desktop from 0 to 1920, Left 1500 and
                            ' Width 800, the width becomes 420. If 420 is smaller than the current
                            ' width, say 600, the width stays 600 and Left moves to 1320 instead.
                            If (Left + Width) > (SystemParameters.VirtualScreenWidth + SystemParameters.VirtualScreenLeft) Then
                                Width = (SystemParameters.VirtualScreenWidth + SystemParameters.VirtualScreenLeft) - Left
                                If Width < Me.Width Then
                                    Width = Me.Width
                                    Left = SystemParameters.VirtualScreenWidth + SystemParameters.VirtualScreenLeft - Width
                                End If
                            End If
                            ' The height is clipped against the bottom edge in the same way. If
                            ' that would make the window shorter than its current height, the
                            ' window is moved up.
                            If (Top + Height) > (SystemParameters.VirtualScreenHeight + SystemParameters.VirtualScreenTop) Then
                                Height = SystemParameters.VirtualScreenHeight + SystemParameters.VirtualScreenTop - Top
                                If Height < Me.Height Then
                                    Height = Me.Height
                                    Top = SystemParameters.VirtualScreenHeight + SystemParameters.VirtualScreenTop - Height
                                End If
                            End If
                            bSetLeftTop = True
                        End If
                    End If
                    ' Setting the startup location to Manual is needed for the restored Left and
                    ' Top to take effect.
                    If bSetLeftTop Then
                        Me.WindowStartupLocation = WindowStartupLocation.Manual
                        Me.Left = Left
                        Me.Top = Top
                        Me.Width = Width
                        Me.Height = Height
                    End If
                End If
                ' Check-date mode overrides the saved maximised flag, so in that mode the window
                ' always stays minimised.
                If m_bOpenForCheckDate Then
                    WindowState = WindowState.Minimized
                ElseIf m_bIsMaximized Then
                    WindowState = WindowState.Maximized
                Else
                    WindowState = WindowState.Normal
                End If
            Else
                MsgBox("Het register voor drasatra | dental is niet beschikbaar.", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            End If
        Catch ex As Exception
            ' Any registry or conversion error is reported to the user, but startup still
            ' continues, and the window is made visible below.
            MsgBox("MainWindow_Initialized fout:" & Environment.NewLine & Environment.NewLine & ex.Message, MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        End Try
        Me.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub MainWindow_ContentRendered(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ContentRendered
        m_bContentRendered = False
    End Sub


    Private Sub MainWindow_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Minimised is enforced again here, in case the state was changed between Initialized and
        ' Loaded.
        If m_bOpenForCheckDate Then
            WindowState = WindowState.Minimized
        End If

        ProgressBar.Visibility = Windows.Visibility.Hidden
        ProgressBar.IsIndeterminate = False
        ProgressBar.Width = 0
        lblStatusBarAccesstext.Content = "Gereed"

        ' InitilizeAll runs before the help button is configured. The help button is enabled only
        ' when PathHelpFile is non-empty at that point.
        InitilizeAll()

        If PathHelpFile <> "" Then
            cmdHelp.IsEnabled = True
        Else
            cmdHelp.IsEnabled = False
        End If

        m_bIsLoading = False
        WebBrowserRalveVioOud.AllowDrop = False

        SetToolBarButtonsSize()

        ' The patient detail labels and grids stay hidden until a patient is shown.
        lbl_Medicaties.Visibility = Visibility.Hidden
        lbl_MTI.Visibility = Visibility.Hidden
        lbl_Allergie.Visibility = Visibility.Hidden
        lbl_InformatieDatum.Visibility = Visibility.Hidden
        lbl_StatusPatient.Visibility = Visibility.Hidden
        lblAnamnese_Tekst.Visibility = Visibility.Hidden
        lblAnamnese_Date.Visibility = Visibility.Hidden
        lbl_URL.Visibility = Visibility.Hidden

        DataGridAnamnese.Visibility = Visibility.Hidden
        DataGridCovid.Visibility = Visibility.Hidden
        DataGridAllergie.Visibility = Visibility.Hidden
        DataGridMedicijn.Visibility = Visibility.Hidden

        comboBoxMessages.Visibility = Visibility.Hidden
        btnSendMail_Serial.Visibility = Visibility.Hidden
        lblStartUP.Content = "Verbinding maken met de database..."
        Dim bReload As Boolean = False
        ' An operator id of 0 starts admin mode, opened from the tab point. This mode hides the
        ' save and clipboard groups and skips the conversion table. A non-zero id fills the
        ' conversion table first, and then both paths load patients with the same arguments.
        If m_iOperator_ID = 0 Then
            m_bOpenFromTabPoint = True
            IsAdmin = True
            RibbonApplicationMenuMenuItem_Setting.Header = "Instellingen..."
            RibbonTab_Tab_Start_Group_Save.Visibility = Visibility.Hidden
            RibbonTab_Tab_Clipboard_Group_Clipboard.Visibility = Visibility.Hidden
            Show_Patients(bReload, m_strWhere, m_iOperator_ID)
        Else
            IsAdmin = False
            RibbonApplicationMenuMenuItem_Setting.Header = "Instellingen (ingelogd als behandelaar)..."
            FillConversionTableRalveVio2MeldaVikMatrix()
            m_bOpenFromTabPoint = False
            Show_Patients(bReload, m_strWhere, m_iOperator_ID)
        End If
        Mouse.OverrideCursor = Cursors.Arrow
        ' Activate and Focus are wrapped in a handler that ignores errors, so a failure to take
        ' focus cannot undo a load that has already finished.
        Try
            Activate()
            Focus()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BtnNext_Click(sender As Object, e As RoutedEventArgs)
        ' The button navigates forward only in the browser control that m_bWebView2Active marks as
        ' active. It checks CanGoForward first, and any navigation error is ignored.
        If m_bWebView2Active Then
            Try
                'Speciaal
                If WebBrowserRalveVio.CanGoForward Then
                    WebBrowserRalveVio.GoForward()
                End If
            Catch ex As Exception
            End Try
        Else
            Try
                'Speciaal
                If WebBrowserRalveVioOud.CanGoForward Then
                    WebBrowserRalveVioOud.GoForward()
                End If
            Catch ex As Exception
            End Try
        End If


    End Sub

    Private Sub BtnPrevious_Click(sender As Object, e As RoutedEventArgs)
        ' Back navigation is chosen between the two browser controls in the same way as forward.
        ' It checks CanGoBack first and ignores errors.
        If m_bWebView2Active Then
            Try
                'Speciaal
                If WebBrowserRalveVio.CanGoBack Then
                    WebBrowserRalveVio.GoBack()
                End If
            Catch ex As Exception
            End Try

        Else
            Try
                'Speciaal
                If WebBrowserRalveVioOud.CanGoBack Then
                    WebBrowserRalveVioOud.GoBack()
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As RoutedEventArgs)
        'Speciaal
        Try
            ' ItemsSource is cleared before Items.Clear because WPF does not allow Items to be
            ' changed while an ItemsSource is bound. It is set to Nothing again after the clear.
            DataGridAnamnese.ItemsSource = Nothing
            DataGridAnamnese.Items.Clear()
            DataGridAnamnese.ItemsSource = Nothing
            DataGridMedicijn.ItemsSource = Nothing
            DataGridMedicijn.Items.Clear()
            DataGridMedicijn.ItemsSource = Nothing
            Mouse.OverrideCursor = Cursors.Wait
            ' The shared patient list is emptied so that Show_Patients rebuilds it from scratch,
            ' and the startup label is shown above the content again in the meantime.
            CurrentPatienten.Clear()
            lblStartUP.Visibility = Windows.Visibility.Visible
            System.Windows.Controls.Panel.SetZIndex(lblStartUP, 1)

            'Main
            tabControlRalveVio.Visibility = Windows.Visibility.Hidden
            Tab_ShowPatient_Single.Visibility = Windows.Visibility.Hidden
            Tab_Website_Patient.Visibility = Windows.Visibility.Hidden
            GridWebsite_Patient.Visibility = Windows.Visibility.Hidden
            Grid_ShowPatient_Single.Visibility = Windows.Visibility.Hidden
            ProgressBar.Visibility = Windows.Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.Visibility = Windows.Visibility.Hidden
            RibbonTab_Tab_Start_Group_Save.Visibility = Windows.Visibility.Hidden
            RibbonApplicationMenuMenuItem_Save.IsEnabled = False
            RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.IsEnabled = False
            m_bIsSaved = False
            RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.Label = SaveResult_NotSaved

            lblStatusBarAccesstext.Content = "Vernieuwen gevens patiënt van de website van drasatra | dental..."
            lblClickFirst.Visibility = Windows.Visibility.Visible
            ' Show_Patients reloads with the current filter and operator. After that, the first
            ' tab is selected.
            Show_Patients(False, m_strWhere, m_iOperator_ID)

            tabControlRalveVio.SelectedIndex = 0

        Catch ex As Exception
            MsgBox("Refresh niet gelukt" & Environment.NewLine & Environment.NewLine & ex.Message, MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        Finally
            ' The finished status text is set in Finally, so it appears even when the refresh
            ' failed and an error message was shown.
            lblStatusBarAccesstext.Content = "Vernieuwen gevens patiënt van de website van drasatra | dental... gereed"
        End Try


    End Sub

    Private Sub BtnRefreshWebsite_Click(sender As Object, e As RoutedEventArgs)

        ' Both browser controls are hidden while the placeholder label and the indeterminate
        ' progress bar show that the site is being opened. ShowWebsite(True) does the actual
        ' loading.
        WebBrowserRalveVio.Visibility = Windows.Visibility.Hidden
        WebBrowserRalveVioOud.Visibility = Windows.Visibility.Hidden
        lblClickFirst.Content = "Openen van de website van drasatra | dental..."
        lblClickFirst.Visibility = Windows.Visibility.Visible

        lblStatusBarAccesstext.Content = "Verbinden met de website van drasatra | dental."
        ProgressBar.Visibility = Windows.Visibility.Visible
        ProgressBar.Width = 150
        ProgressBar.IsIndeterminate = True
        ShowWebsite(True)


    End Sub

    Private Sub BtnSaveAnamnese_Click(sender As Object, e As RoutedEventArgs)
        Dim cPatient As Patient

        ' SaveAnamnese is called once for each patient that is currently loaded. With an empty
        ' list, nothing is saved.
        For Each cPatient In CurrentPatienten
            SaveAnamnese(cPatient)
        Next

    End Sub

    Private Sub BtnSendMail_Click(sender As Object, e As RoutedEventArgs)
        Dim cPatient As Patient
        ' This flag is set once SendMail returns Ignore, and it then stays set for the remaining
        ' patients in this click.
        Dim bAlwaysNotSend As Boolean = False
        For Each cPatient In CurrentPatienten
            ' The resend warnings are skipped in tab-point (admin) mode, so every loaded patient
            ' is mailed without asking.
            If Not m_bOpenFromTabPoint Then
                Dim dLastSend As Date
                Try
                    Dim strSendMsg As String = String.Empty

                    ' When the anamnese date parses, only the month-based rule is checked. The
                    ' e-mail-received rule in the Else branch is used only when that date does not
                    ' parse.
                    If Date.TryParse(cPatient.AnamneseDatum_Drasatra, dLastSend) Then
                        ' A warning appears when the last anamnese is within the delay period. For
                        ' example, with a delay of 6 months and a date two calendar months back,
                        ' DateDiff counts 2 month boundaries, so the message says it is valid for
                        ' 4 more months. The end date shown is the anamnese date plus 6 months.
                        If dLastSend > DateAdd(DateInterval.Month, -DelayTimeInMonths, Now) Then
                            strSendMsg = String.Format("De huidige instelling voor NIET opnieuw verzenden is {0} {1}.", DelayTimeInMonths.ToString(), IIf(DelayTimeInMonths <> 1, "maanden", "maand")) & Environment.NewLine & Environment.NewLine
                            If (DelayTimeInMonths - DateDiff(DateInterval.Month, dLastSend, Now)) = 1 Then
                                strSendMsg += "De anamnese is nog " & CStr(DelayTimeInMonths - DateDiff(DateInterval.Month, dLastSend, Now)) & " maand geldig tot "
                            Else
                                strSendMsg += "De anamnese is nog " & CStr(DelayTimeInMonths - DateDiff(DateInterval.Month, dLastSend, Now)) & " maanden geldig tot "
                            End If
                            strSendMsg += DateAdd(DateInterval.Month, DelayTimeInMonths, dLastSend) & "." & Environment.NewLine & Environment.NewLine
                            strSendMsg += "De e-mail toch verzenden?"
                            ' Any answer other than Yes, including Cancel, leaves the whole
                            ' handler. Patients later in the list are then not processed, and the
                            ' status bar is not reset.
                            If MsgBox(strSendMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.DefaultButton2, "MeldaVik") <> MsgBoxResult.Yes Then
                                Exit Sub
                            End If
                        End If
                    Else
                        ' This is the same warning, counted in weeks from the date the e-mail was
                        ' received, and it applies only when the patient reports that the e-mail
                        ' was received.
                        If cPatient.EMailToRecieved() AndAlso Date.TryParse(cPatient.EMail_HasBeenRecieved, dLastSend) AndAlso dLastSend > DateAdd(DateInterval.WeekOfYear, -DelayTimeInMonths_EMail, Now) Then
                            strSendMsg = String.Format("De huidige instelling voor NIET opnieuw verzenden is {0} {1}.", DelayTimeInMonths_EMail.ToString(), IIf(DelayTimeInMonths_EMail <> 1, "weken", "week")) & Environment.NewLine & Environment.NewLine
                            If (DelayTimeInMonths_EMail - DateDiff(DateInterval.WeekOfYear, dLastSend, Now)) = 1 Then
                                strSendMsg += "De e-mail is nog " & CStr(DelayTimeInMonths_EMail - DateDiff(DateInterval.WeekOfYear, dLastSend, Now)) & " week geldig tot "
                            Else
                                strSendMsg += "De e-mail is nog " & CStr(DelayTimeInMonths_EMail - DateDiff(DateInterval.WeekOfYear, dLastSend, Now)) & " weken geldig tot "
                            End If
                            strSendMsg += DateAdd(DateInterval.WeekOfYear, DelayTimeInMonths_EMail, dLastSend) & "." & Environment.NewLine & Environment.NewLine
                            strSendMsg += "De e-mail toch verzenden?"
                            If MsgBox(strSendMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.MsgBoxSetForeground Or MsgBoxStyle.DefaultButton2, "MeldaVik") <> MsgBoxResult.Yes Then
                                Exit Sub
                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If

            lblStatusBarAccesstext.Content = "Verzenden van e-mail aan " & cPatient.Initials & " " & cPatient.Aanschrijfnaam & "..."

            Dim bSend As Boolean = False

            ' The patient is mailed unless Ignore was returned earlier in this loop and the
            ' practice SMTP server name contains one of the two hard-coded host substrings.
            ' Patients on other servers are still mailed.
            If Not bAlwaysNotSend Or Not (InStr(LCase(cPatient.CurrentPractice_E_Mail_SMTPServer), "zorgmail") > 0 Or InStr(LCase(cPatient.CurrentPractice_E_Mail_SMTPServer), "lifeline") > 0) Then
                Dim msgBoxResultEMailSend = SendMail(cPatient)

                ' When the send succeeds, a status of "Nee" becomes "Ja". A status that was
                ' already "Ja" sets bSend, which selects the HTML or text message below. In both
                ' cases the patient is marked as no longer needing a send, and the send button is
                ' disabled.
                If msgBoxResultEMailSend = MsgBoxResult.Ok Then
                    If InStr(cPatient.EMail_Verzonden, "Nee") <> 0 Then
                        cPatient.EMail_Verzonden = "Ja"
                        cPatient.EMail2Send = False
                        btnSendMail.IsEnabled = False
                    ElseIf InStr(cPatient.EMail_Verzonden, "Ja") <> 0 Then
                        cPatient.EMail2Send = False
                        btnSendMail.IsEnabled = False
                        bSend = True
                    End If

                Else
                    ' Cancel or Abort stops the whole loop at once, because the mail server is
                    ' treated as unavailable for every remaining patient.
                    If msgBoxResultEMailSend = MsgBoxResult.Cancel Or msgBoxResultEMailSend = MsgBoxResult.Abort Then
                        lblStatusBarAccesstext.Content = "Verzenden afgebroken"
                        cPatient.EMail_Verzonden = "Nee"
                        lbl_StatusPatient.Content = "E-mail is NIET verstuurd, e-mail server is niet beschikbaar"
                        Exit Sub
                    ElseIf msgBoxResultEMailSend = MsgBoxResult.Ignore Then
                        bAlwaysNotSend = True
                        cPatient.EMail_Verzonden = "Nee"
                        lbl_StatusPatient.Content = "E-mail is NIET verstuurd, ZorgMail niet beschikbaar"
                    Else
                        cPatient.EMail_Verzonden = "Nee"
                    End If

                End If
                ' The status label is overwritten for each patient, so after the loop it shows
                ' only the result for the last patient processed.
                If bSend Then
                    If IsHTML Then
                        lbl_StatusPatient.Content = "E-mail (HTML-volgende) is nu verstuurd, op " & FormatDateTime(Now, DateFormat.LongDate)
                    Else
                        lbl_StatusPatient.Content = "E-mail (TXT-volgende) is nu verstuurd, op " & FormatDateTime(Now, DateFormat.LongDate)
                    End If
                ElseIf InStr(cPatient.EMail_Verzonden, "Ja") <> 0 Then
                    lbl_StatusPatient.Content = "E-mail is nu verstuurd, op " & FormatDateTime(Now, DateFormat.LongDate)
                Else
                    lbl_StatusPatient.Content = "E-mail is NIET verstuurd"
                End If

            Else
                ' Patients skipped because of the Ignore flag are marked as not sent without
                ' SendMail being called.
                cPatient.EMail_Verzonden = "Nee"
                lbl_StatusPatient.Content = "E-mail is NIET verstuurd, ZorgMail niet beschikbaar"
            End If
        Next
        ' "Gereed" is shown only when the loop finishes normally. The early Exit Sub paths above
        ' leave the last progress or cancel text on the status bar.
        lblStatusBarAccesstext.Content = "Gereed"
    End Sub

End Class
