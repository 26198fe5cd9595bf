' Handles the main window's ribbon and command events: sending e-mail to the loaded patients one
' by one, turning the startup command into a patient filter and operator ID, ribbon layout and its
' minimize toggle, and the settings, help, about, PDF, website and clipboard actions.
' ParseMijnCommand stores m_strWhere and m_iOperator_ID, and the settings handler passes both to
' Show_Patients to load the same patients again. Most handlers work on the shared CurrentPatienten
' collection. Every change of Ribbon.IsMinimized is followed by SetTooltipRibbonButtonExpand so
' the expand button's icon and tooltip match the ribbon state.
Imports System.IO
Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls.Ribbon
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports QuareTix.Request
Imports Microsoft.Win32
Imports QuareTix.RalveVioModule

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Globale variabelen"

#End Region

#Region "Controls"


#End Region

#Region "Events"

    ''' <summary>
    ''' Walks CurrentPatienten once and calls SendMail for each patient flagged EMail2Send whose
    ''' EMail_Verzonden is still "Nee". The result of SendMail decides what happens: Ok marks the
    ''' patient "Ja" and counts it, Cancel or Abort ends the loop, and Ignore counts the patient as
    ''' not sent because the mail service was unavailable. Any other result only resets the flag to
    ''' "Nee". The status bar shows the totals at the end.
    ''' </summary>
    Private Sub BtnSendMail_Serial_Click(sender As Object, e As RoutedEventArgs)

        ' Becomes True after the first Ignore result. It turns on the skipping rule below and
        ' selects the longer summary message at the end.
        Dim bZorgMailGekozen As Boolean = False
        Dim lZorgMailNU As Long = 0
        Dim lMailNU As Long = 0

        ' An indeterminate bar is shown because the number of eligible patients is not counted in
        ' advance. It is hidden and its width reset to 0 after the loop.
        ProgressBar.Visibility = Visibility.Visible
        ProgressBar.Width = 150
        ProgressBar.IsIndeterminate = True

        For Each oPatient As Patient In CurrentPatienten

            If oPatient.EMail2Send And oPatient.EMail_Verzonden = "Nee" Then

                lblStatusBarAccesstext.Content = "Verzenden van e-mail aan " & oPatient.Initials & " " & oPatient.Aanschrijfnaam

                ' SendMail is called while no Ignore has been seen, or when the practice SMTP
                ' server name contains neither "zorgmail" nor "lifeline". LCase makes this match
                ' case-insensitive. For example, after one Ignore, a patient whose server name
                ' contains "Lifeline" goes to the Else branch and is counted as not sent without a
                ' new attempt.
                If Not bZorgMailGekozen Or Not (InStr(LCase(oPatient.CurrentPractice_E_Mail_SMTPServer), "zorgmail") > 0 Or InStr(LCase(oPatient.CurrentPractice_E_Mail_SMTPServer), "lifeline") > 0) Then

                    Dim result As MsgBoxResult = SendMail(oPatient)

                    If result = MsgBoxResult.Ok Then
                        ' InStr returns the match position, so any nonzero value counts as True.
                        If InStr(oPatient.EMail_Verzonden, "Nee") Then
                            oPatient.EMail_Verzonden = "Ja"
                            btnSendMail.IsEnabled = False
                        End If
                        lMailNU += 1
                    ElseIf result = MsgBoxResult.Cancel Or result = MsgBoxResult.Abort Then
                        lblStatusBarAccesstext.Content = "Verzenden afgebroken"
                        oPatient.EMail_Verzonden = "Nee"
                        Exit For
                    ElseIf result = MsgBoxResult.Ignore Then
                        bZorgMailGekozen = True
                        oPatient.EMail_Verzonden = "Nee"
                        lblStatusBarAccesstext.Content = "E-mail is NIET verstuurd, ZorgMail niet beschikbaar"
                        lZorgMailNU += 1
                    Else
                        oPatient.EMail_Verzonden = "Nee"
                    End If
                Else
                    oPatient.EMail_Verzonden = "Nee"
                    lblStatusBarAccesstext.Content = "E-mail is NIET verstuurd, ZorgMail niet beschikbaar"
                    lZorgMailNU += 1
                End If

            End If

            ' Runs for every patient, eligible or not, so changed send states appear in the grid
            ' while the loop is still running.
            datagridPatienten.Items.Refresh()

        Next

        ' Called only after the loop, so the mail controls are set from the final send states of
        ' all patients.
        SetMailEnabled()

        ProgressBar.Visibility = Visibility.Hidden
        ProgressBar.Width = 0
        ProgressBar.IsIndeterminate = False

        ' For example, 3 sent and 2 skipped gives "3 verzonden e-mails, 2 maal was ZorgMail niet
        ' beschikbaar". This replaces any status text set during the loop.
        If bZorgMailGekozen Then
            lblStatusBarAccesstext.Content = String.Format("{0} verzonden e-mails, {1} maal was ZorgMail niet beschikbaar", lMailNU.ToString, lZorgMailNU.ToString)
        Else
            lblStatusBarAccesstext.Content = String.Format("{0} verzonden e-mails. Gereed", lMailNU.ToString)
        End If

    End Sub

    ''' <summary>
    ''' Reads My.Application.MijnCommand, checks its shape and stores the patient filter and
    ''' operator ID for later loading. It returns True only when both values have been stored. On
    ''' any rejection it shows the startup error and returns False. When bNextInstance is set, the
    ''' user must first confirm; because of DefaultButton2, pressing Enter answers No.
    ''' </summary>
    Friend Function ParseMijnCommand(ByVal bNextInstance As Boolean) As Boolean

        ParseMijnCommand = False

        If bNextInstance AndAlso MsgBox("Tweede instantie openen en oude gegevens verwijderen?", vbQuestion + vbYesNo + MsgBoxStyle.DefaultButton2 + vbMsgBoxSetForeground, "MeldaVik") = vbNo Then Exit Function

        ' The patient views and mail controls are hidden before parsing, so they stay hidden
        ' however the method exits.
        tabControlRalveVio.Visibility = Visibility.Hidden
        Tab_ShowPatient_Single.Visibility = Visibility.Hidden
        Tab_Website_Patient.Visibility = Visibility.Hidden
        GridWebsite_Patient.Visibility = Visibility.Hidden
        Grid_ShowPatient_Single.Visibility = Visibility.Hidden
        datagridPatienten.Visibility = Visibility.Hidden

        btnSendMail_Serial.Visibility = Visibility.Hidden
        lbl_StatusPatient_Exists.Visibility = Visibility.Hidden
        lbl_InformatieDatum_Exists.Visibility = Visibility.Hidden
        lbl_URL_Exists.Visibility = Visibility.Hidden

        lblSendMail_Exists.Visibility = Visibility.Hidden
        btnSendMail_Serial.Visibility = Visibility.Hidden

        Dim strMijnCommand As String = Trim(My.Application.MijnCommand)

        ' This one message is reused for every rejection below, including the exceptions caught by
        ' the Try block.
        Dim strError As String = "Geen geldig patiëntnummer bij opstarten." & Environment.NewLine & Environment.NewLine & ApplicationTitle & " Is alleen op te starten vanuit MeldaVik."

        If strMijnCommand <> "" Then
            ' This exact placeholder command returns False without showing any message.
            If strMijnCommand.Trim = "[MeldaVik] (0) 000000" Then
                Exit Function
            End If

            ' The command has the form "[...] (operator) [@]ids[|name]". Everything up to and
            ' including the first "]" is dropped, e.g. "[MeldaVik] (12) 345 678" leaves "(12) 345
            ' 678".
            If strMijnCommand.IndexOf("]") > -1 Then
                strMijnCommand = Trim(strMijnCommand.Substring(strMijnCommand.IndexOf("]") + 1))
            Else
                lblStartUP.Content = strError
                MsgBox(strError, vbMsgBoxSetForeground + MsgBoxStyle.Information, "MeldaVik")
                Exit Function
            End If
        Else
            lblStartUP.Content = strError
            MsgBox(strError, vbMsgBoxSetForeground + MsgBoxStyle.Information, "MeldaVik")
            Exit Function
        End If

        Dim iPos As Integer

        Dim iPatient_ID As Integer = 0

        Dim iOperator_ID As Integer = 0

        Dim strName As String = String.Empty
        Dim strWhere As String = String.Empty

        ' The whole parse sits inside a Try. A non-numeric operator value, such as "(ab)", makes
        ' CInt throw and ends in the same error message.
        Try
            If strMijnCommand.Trim <> "" Then
                ' Any text before "(" is dropped. A command without "(" or without a following ")"
                ' is rejected.
                iPos = strMijnCommand.IndexOf("(")
                If iPos > -1 Then
                    strMijnCommand = Trim(strMijnCommand.Substring(iPos + 1))
                    iPos = strMijnCommand.IndexOf(")")
                    If iPos > -1 Then
                        iOperator_ID = CInt(strMijnCommand.Substring(0, iPos).Trim)
                        strMijnCommand = Trim(strMijnCommand.Substring(iPos + 1))
                        ' An "@" after the operator sets m_bOpenForCheckDate and drops everything
                        ' up to and including it, so "@345 678" leaves "345 678".
                        iPos = strMijnCommand.IndexOf("@")
                        If iPos > -1 Then
                            m_bOpenForCheckDate = True
                            strMijnCommand = Trim(strMijnCommand.Substring(iPos + 1))
                        End If
                        ' The part after "|" is split off only when the operator ID is positive.
                        ' Otherwise the whole remainder, name included, goes through the ID check
                        ' below.
                        strWhere = strMijnCommand
                        If iOperator_ID > 0 Then
                            ' Val reads only the leading number of the first ID, so "345|Jansen"
                            ' and "345 678" give 345. This ID is used only for the window title.
                            iPatient_ID = CInt(Val(strWhere.Split(" "c)(0)))
                            iPos = strMijnCommand.IndexOf("|")
                            If iPos > -1 Then
                                strName = Trim(strMijnCommand.Substring(iPos + 1))
                                strWhere = Trim(strWhere.Substring(0, iPos))
                            End If
                        End If
                        ' An empty ID list becomes the single ID "0" rather than being rejected.
                        If strWhere = "" Then
                            strWhere = "0"
                        Else
                            For Each strID As String In strWhere.Split(" "c)
                                Dim lID As Long
                                ' NumberStyles.None accepts digits only, with no sign, spaces or
                                ' separators. An empty piece from a double space fails too, so
                                ' only digit runs separated by single spaces reach the filter
                                ' text.
                                If Not Long.TryParse(strID, Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, lID) Then
                                    MsgBox(strError, vbMsgBoxSetForeground + MsgBoxStyle.Information, "MeldaVik")
                                    Exit Function
                                End If
                            Next
                            ' Turns the spaces into the filter text, so "345 678" becomes "345 Or
                            ' Patient_ID = 678". A single ID stays as it is.
                            strWhere = strWhere.Replace(" ", " Or Patient_ID = ")
                        End If
                    End If
                Else
                    MsgBox(strError, vbMsgBoxSetForeground + MsgBoxStyle.Information, "MeldaVik")
                    Exit Function
                End If
            Else
                MsgBox(strError, vbMsgBoxSetForeground + MsgBoxStyle.Information, "MeldaVik")
                Exit Function
            End If
        Catch ex As Exception
            MsgBox(strError, vbMsgBoxSetForeground + MsgBoxStyle.Information, "MeldaVik")
            Exit Function
        End Try

        lblStartUP.Content = "Verbinding maken met de database..."

        ' The title gets a prefix only when the operator, the first patient ID and the name are
        ' all present. For example, the name "Name" with ID 345 gives "Name 345 - " in front of
        ' the existing title.
        If iOperator_ID > 0 AndAlso iPatient_ID > 0 AndAlso strName.Trim <> "" Then
            Me.Title = strName.Trim & " " & iPatient_ID.ToString & " - " & Me.Title
        End If

        ' These fields keep their values after startup. The settings handler reuses them to load
        ' the same patients again.
        m_strWhere = strWhere
        m_iOperator_ID = iOperator_ID

        Return True

    End Function

    ''' <summary>
    ''' Once the window has loaded, the ribbon is shifted up by a negative top margin equal to the
    ''' quick access toolbar's height, and that toolbar is then hidden. This covers the space the
    ''' toolbar would have used. The ribbon is also expanded, the expand button is synchronised, and
    ''' the cursor override is reset to an arrow.
    ''' </summary>
    Private Sub RibbonWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Me.Ribbon.Visibility = Visibility.Visible

        ' ActualHeight is only valid after layout, which is why this runs in the Loaded event.
        Dim dMargin As Double = -Me.RibbonQuickAccessToolBar.ActualHeight

        Me.Ribbon.Margin = New Thickness(0, dMargin, 0, 0)

        Me.RibbonQuickAccessToolBar.Visibility = Visibility.Hidden

        Panel.SetZIndex(LayoutRoot, 0)

        Me.Ribbon.IsMinimized = False

        SetTooltipRibbonButtonExpand()

        Me.Ribbon.Visibility = Visibility.Visible

        cmdExpand.Visibility = Visibility.Visible
        cmdHelp.Visibility = Visibility.Visible

        Mouse.OverrideCursor = Cursors.Arrow

    End Sub

    Private Sub Ribbon_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs)
        ' Marking the event handled stops the ribbon's built-in context menu from opening.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Depending on the OpenInSeparateWindow setting, this either starts the default browser with
    ''' the portal address or opens a modal website window owned by this one.
    ''' </summary>
    Private Sub RibbonApplicationMenuMenuItem_WebSite_Open_Click(sender As Object, e As RoutedEventArgs)

        If OpenInSeparateWindow Then

            Dim oProcess As New System.Diagnostics.Process

            oProcess.StartInfo.FileName = GetDefaultBrowser()
            oProcess.StartInfo.Arguments = "http://www.zorgportaal.example"

            oProcess.Start()

        Else

            Dim oWindow As New WindowWebSite
            oWindow.Owner = Me
            oWindow.ShowDialog()

        End If

    End Sub

    ''' <summary>
    ''' Works like the website item, but uses the login address from URL_RalveVio_Login or the modal
    ''' login window.
    ''' </summary>
    Private Sub RibbonApplicationMenuMenuItem_WebSite_LogIn_Click(sender As Object, e As RoutedEventArgs)

        If OpenInSeparateWindow Then

            Dim oProcess As New System.Diagnostics.Process

            oProcess.StartInfo.FileName = GetDefaultBrowser()
            oProcess.StartInfo.Arguments = URL_RalveVio_Login

            oProcess.Start()

        Else

            Dim oWindow As New WindowLogIn
            oWindow.Owner = Me
            oWindow.ShowDialog()

        End If

    End Sub

    ''' <summary>
    ''' Calls SaveAnamnese for every loaded patient. The Start tab's save button at the next handler
    ''' does exactly the same.
    ''' </summary>
    Private Sub RibbonApplicationMenuMenuItem_Save_Click(sender As Object, e As RoutedEventArgs)

        For Each oPatient As Patient In CurrentPatienten
            SaveAnamnese(oPatient)
        Next

    End Sub

    Private Sub RibbonTab_Tab_Start_Group_Save_RibbonButton_Save_Click(sender As Object, e As RoutedEventArgs)

        For Each oPatient As Patient In CurrentPatienten
            SaveAnamnese(oPatient)
        Next

    End Sub

    ''' <summary>
    ''' The two settings are read before the modal dialog opens, so they can be compared with their
    ''' values after it closes.
    ''' </summary>
    Private Sub RibbonApplicationMenuMenuItem_Setting_Click(sender As Object, e As RoutedEventArgs)

        Dim bOpenInSeparateWindow As Boolean = OpenInSeparateWindow
        Dim bIsHTML As Boolean = IsHTML
        Dim oWindow As New WindowSettings
        oWindow.Owner = Me
        oWindow.ShowDialog()

        Dim bSaved As Boolean = oWindow.HasBeenSaved

        ' If the window mode changed while the website was shown, the visible flag is cleared.
        If bOpenInSeparateWindow <> OpenInSeparateWindow AndAlso m_bWebSiteVisible Then
            m_bWebSiteVisible = False
        End If

        ' If the HTML setting changed, the mail button is re-enabled as soon as one patient's
        ' EMail_HasBeenSent is neither of the two refusal texts. Exit Sub then leaves the whole
        ' handler, so the reload prompt below is not reached in that case.
        If bIsHTML <> IsHTML Then
            Try
                For Each oPatient As Request.Patient In CurrentPatienten
                    If oPatient.EMail_HasBeenSent <> "Patiënt niet akkoord" AndAlso oPatient.EMail_HasBeenSent <> "Praktijk niet toegevoegd" Then
                        btnSendMail.IsEnabled = True
                        Exit Sub
                    End If
                Next
            Catch ex As Exception

            End Try
        End If

        ' The reload prompt appears only when the window was opened from the tab point, the dialog
        ' saved, and patients are loaded. On OK the list is cleared, the ribbon is restored to the
        ' Start tab, and Show_Patients runs with the stored filter. A count of 1 gives
        ' "regel"/"patiënt"; any other count gives the plural forms.
        If m_bOpenFromTabPoint Then

            If bSaved AndAlso CurrentPatienten IsNot Nothing AndAlso CurrentPatienten.Count > 0 Then
                If MsgBox(String.Format("Bij {0} {1} van {2} Is (mogelijk) een verandering door aangebrachte wijzigingen." & Environment.NewLine & Environment.NewLine & "Opnieuw de {0} {1} opvragen?", CurrentPatienten.Count.ToString, IIf(CurrentPatienten.Count <> 1, "regels", "regel"), IIf(CurrentPatienten.Count <> 1, "patiënten", "patiënt")), vbOKCancel + vbQuestion + vbMsgBoxSetForeground, "MeldaVik") = vbOK Then
                    btnSendMail_Serial.Visibility = Visibility.Hidden
                    CurrentPatienten.Clear()
                    cmdExpand.IsEnabled = True
                    Ribbon.IsMinimized = False
                    Me.RibbonTab_Start.Visibility = Visibility.Visible
                    Me.RibbonTab_Start.IsSelected = True
                    Show_Patients(False, m_strWhere, m_iOperator_ID)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Looks for the manual PDF by its exact file name in a fixed folder under the roaming
    ''' application data path, so zero or one file is found. A missing folder makes GetFiles throw,
    ''' and the inner Catch shows the same "not found" text with the exception message. The outer
    ''' Catch silently absorbs anything that fails inside that handling.
    ''' </summary>
    Private Sub RibbonApplicationMenuMenuItem_PDF_Click(sender As Object, e As RoutedEventArgs)

        Try

            Try

                Dim files() As String = Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MeldaVik\Database Test\MeldaVikDocuments\", "MeldaVik - RalveVio.pdf")

                If files.Length = 0 Then
                    Dim strMessage As String = "Het bestand 'MeldaVik - RalveVio' is niet gevonden"

                    MessageBox.Show(Me, strMessage, CType(Application.Current.Resources("applicationTitle"), String), MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)
                Else
                    For Each strFile As String In files

                        Process.Start(strFile)

                    Next
                End If

            Catch ex As Exception

                Dim strMessage As String = "Het bestand 'MeldaVik - RalveVio' is niet gevonden" & Environment.NewLine & Environment.NewLine & ex.Message

                MessageBox.Show(Me, strMessage, CType(Application.Current.Resources("applicationTitle"), String), MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK)

            End Try

        Catch ex2 As System.Exception

        End Try

    End Sub

    ''' <summary>
    ''' The version is fetched only when it is still 0. If it stays 0, "Niet bepaald" is shown
    ''' instead of a build number. The text joins a test or production prefix, the build number and
    ''' the assembly version. Test builds are shown in red.
    ''' </summary>
    Private Sub RibbonApplicationMenu_About_Click(sender As Object, e As RoutedEventArgs)

        If CurrentVersionMeldaVik() = 0 Then
            GetCurrentVersionMeldaVik()
        End If

        Dim strVersion As String = String.Empty

        If IsProduction = False Then
            strVersion = "TEST - Versie 3 - Build "
        Else
            strVersion = "Versie 3 - Build "
        End If

        If CurrentVersionMeldaVik() = 0 Then
            strVersion = strVersion & "Niet bepaald"
        Else
            strVersion = strVersion & CurrentVersionMeldaVik.ToString
        End If

        strVersion = strVersion & String.Format(", subversie {0}", My.Application.Info.Version.ToString) & " [27-08-2026]"

        Dim wndAbout As New WindowAbout
        wndAbout.txtVersion.Text = strVersion
        If Not IsProduction Then wndAbout.txtVersion.Foreground = Brushes.Red

        strVersion = ApplicationTitle & " is gebaseerd op de Windows Presentation Foundation™"

        wndAbout.txtWPF.Text = strVersion
        wndAbout.txtWPF.Foreground = Brushes.DarkGray

        wndAbout.Owner = Me
        wndAbout.ShowDialog()

        wndAbout = Nothing

    End Sub

    Private Sub RibbonApplicationMenu_Close_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears the clipboard, puts the current patient's BSN on it as text, and then swaps the
    ''' button's icons and tooltip to show that the clipboard is filled. Any exception, for example
    ''' with no current patient, stops the remaining steps without a message.
    ''' </summary>
    Private Sub RibbonTab_Tab_Clipboard_Group_Clipboard_RibbonButton_Clipboard_Click(sender As Object, e As RoutedEventArgs)

        Try

            Clipboard.Clear()
            Clipboard.SetData(DataFormats.Text, CurrentPatient.BSN)

            ' The image file name is built from the size suffix fields, so each button size loads
            ' its own variant of the checked clipboard icon.
            RibbonTab_Tab_Clipboard_Group_Clipboard_RibbonButton_Clipboard.LargeImageSource = New BitmapImage(New Uri("Images/clipboard_checks_BSN_" & m_strLargeImageSource & ".png", System.UriKind.Relative))

            RibbonTab_Tab_Clipboard_Group_Clipboard_RibbonButton_Clipboard.SmallImageSource = New BitmapImage(New Uri("Images/clipboard_checks_BSN_" & m_strSmallImageSource & ".png", System.UriKind.Relative))

            RibbonTab_Tab_Clipboard_Group_Clipboard_RibbonButton_Clipboard.ToolTip = "Het BSN is tijdelijk in het klembord geplaatst om te gebruiken op de drasatra | dental site" & Environment.NewLine & "Klik opnieuw om het klembord opnieuw te vullen"

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Flips the minimized state, then updates the button so its icon and tooltip describe the next
    ''' click.
    ''' </summary>
    Private Sub RibbonButtonExpand_Click(sender As Object, e As RoutedEventArgs) Handles cmdExpand.Click

        If Ribbon.IsMinimized Then
            Ribbon.IsMinimized = False
        Else
            Ribbon.IsMinimized = True
        End If

        SetTooltipRibbonButtonExpand()

    End Sub

    ''' <summary>
    ''' Opens the help file through its shell file association. An empty path does nothing, and a
    ''' failure is reported in a message box.
    ''' </summary>
    Private Sub RibbonButtonHelp_Click(sender As Object, e As RoutedEventArgs) Handles cmdHelp.Click

        If PathHelpFile <> "" Then
            Try
                Process.Start(PathHelpFile)
            Catch ex As Exception
                MessageBox.Show("mnuHelpContext_Click fout" & Environment.NewLine & ex.Message, ApplicationTitle, MessageBoxButton.OK, MessageBoxImage.Information)
            End Try
        End If

    End Sub

#End Region

#Region "SetTooltips en openen/sluiten bestanden"

    ''' <summary>
    ''' While the ribbon is minimized, the button shows the "minimize_" images and offers to expand
    ''' it. Otherwise it shows the "maximize_" images and offers to minimize it. An exception, such
    ''' as a missing image, silently skips the remaining assignments.
    ''' </summary>
    Private Sub SetTooltipRibbonButtonExpand()

        Try

            With Me.cmdExpand
                If Ribbon.IsMinimized Then
                    .SmallImageSource = New BitmapImage(New Uri("Images/minimize_" & m_strSmallImageSource & ".png", System.UriKind.Relative))
                    .ToolTipImageSource = New BitmapImage(New Uri("Images/minimize_" & m_strExtraSmallImageSource & ".png", System.UriKind.Relative))
                    .ToolTipTitle = "Het lint uitvouwen (Ctrl + F1)"
                    .ToolTipDescription = "Het lint weergeven zodat het altijd Is uitgevouwen, ook als op een opdracht Is geklikt"
                Else
                    .SmallImageSource = New BitmapImage(New Uri("Images/maximize_" & m_strSmallImageSource & ".png", System.UriKind.Relative))
                    .ToolTipImageSource = New BitmapImage(New Uri("Images/maximize_" & m_strExtraSmallImageSource & ".png", System.UriKind.Relative))
                    .ToolTipTitle = "Het lint minimaliseren (Ctrl + F1)"
                    .ToolTipDescription = "Alleen de namen van de tabbladen weergeven op het lint"
                End If
            End With

        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
