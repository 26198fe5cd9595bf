' Lets the user edit and test two service URLs and change the message format, two delay values and
' a separate-window option, all kept in module-level values. The text, combo and radio handlers
' set per-setting dirty flags, and SetSaveEnabled turns those flags into the Save and Reset button
' states. SaveSettings writes each dirty setting and tests the URLs first. The Close button and
' the Closing event both offer to save pending changes. Only a failed URL test makes SaveSettings
' return False, and that keeps the window open.
Option Explicit On
Imports System.Windows.Media

''' <summary>
''' Settings window for the questionnaire service. URL changes are tested before they are kept. A
''' failed test puts the module values back to the ones they held before the test.
''' </summary>
Public Class WindowSettings
#Region "Fields"
    ''' <summary>
    ''' Baseline URLs that the Reset button is compared against; Loaded fills them from the current
    ''' values and BtnReset_Click replaces them with the defaults.
    ''' </summary>
    Private m_strURL_RalveVio_Api_Original As String
    Private m_strURL_RalveVio_PracticeAdmin_Original As String
    ''' <summary>
    ''' Pending format choice from the radio buttons; it reaches RalveVioModule.IsHTML only when
    ''' SaveSettings runs with _IsDirty_IsHTML set.
    ''' </summary>
    Private m_bIsHTML As Boolean
    ''' <summary>
    ''' While True, the TextChanged handlers skip SetSaveEnabled, so SaveSettings can rewrite both
    ''' text boxes without recomputing the button state after each one.
    ''' </summary>
    Private m_bNoRecurrency As Boolean

    ''' <summary>
    ''' URL dirty flag, recomputed by every SetSaveEnabled call from text-box versus stored URL
    ''' comparison; the other flags are set only by their own handlers.
    ''' </summary>
    Private _IsDirty As Boolean = False
    ''' <summary>
    ''' Becomes True once any setting is written and is never cleared in this class.
    ''' </summary>
    Private _HasBeenSaved As Boolean = False

    Dim _IsDirty_DelayTimeInMonths As Boolean = False
    Dim _IsDirty_DelayTimeInMonths_EMail As Boolean = False
    Dim _IsDirty_IsHTML As Boolean = False

#End Region

#Region "Properties"
    ''' <summary>
    ''' Lets the caller see whether anything was written while the window was open.
    ''' </summary>
    Public Property HasBeenSaved() As Boolean
        Get
            Return _HasBeenSaved
        End Get
        Set(ByVal value As Boolean)
            _HasBeenSaved = value
        End Set
    End Property

    Public Property IsDirty() As Boolean
        Get
            Return _IsDirty
        End Get
        Set(ByVal value As Boolean)
            _IsDirty = value
        End Set
    End Property

    Public Property IsDirty_DelayTimeInMonths() As Boolean
        Get
            Return _IsDirty_DelayTimeInMonths
        End Get
        Set(ByVal value As Boolean)
            _IsDirty_DelayTimeInMonths = value
        End Set
    End Property

    Public Property IsDirty_DelayTimeInMonths_EMail() As Boolean
        Get
            Return _IsDirty_DelayTimeInMonths_EMail
        End Get
        Set(ByVal value As Boolean)
            _IsDirty_DelayTimeInMonths_EMail = value
        End Set
    End Property

#End Region

    Public Sub New()

        ' Dit aanroepen is vereist voor de ontwerpfunctie.
        InitializeComponent()

        ' Voeg initialisaties toe nadat InitializeComponent is aangeroepen.

    End Sub

#Region "If User did changes"
    ''' <summary>
    ''' When the user answers OK and the save fails its URL test, the close is cancelled. When the
    ''' user answers Cancel, the window closes and nothing is written.
    ''' </summary>
    Private Sub WindowSettings_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        If _IsDirty Or _IsDirty_DelayTimeInMonths Or _IsDirty_DelayTimeInMonths_EMail Or _IsDirty_IsHTML Then
            If MsgBox("De veranderde waarden opslaan?",
                      MsgBoxStyle.OkCancel + MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik") = MsgBoxResult.Ok Then
                If SaveSettings() = False Then
                    e.Cancel = True
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' A failed save returns before Close, so the window stays open with the entered values.
    ''' </summary>
    Private Sub BtnClose_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        If _IsDirty Or _IsDirty_DelayTimeInMonths Or _IsDirty_DelayTimeInMonths_EMail Or _IsDirty_IsHTML Then
            If MsgBox("De veranderde waarden opslaan?",
                      MsgBoxStyle.OkCancel + MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik") = MsgBoxResult.Ok Then
                If SaveSettings() = False Then Return
            Else
                ' The changes are discarded, so the Closing handler does not ask again.
                _IsDirty = False
                _IsDirty_DelayTimeInMonths = False
                _IsDirty_DelayTimeInMonths_EMail = False
                _IsDirty_IsHTML = False
            End If
        End If
        Me.Close()

    End Sub

    ''' <summary>
    ''' The result of SaveSettings is not needed here because the window stays open either way.
    ''' </summary>
    Private Sub BtnSave_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If MsgBox("De ingevoerde waarden worden eerst getest alvorens te worden gebruikt.", MsgBoxStyle.OkCancel + MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik") <> MsgBoxResult.Ok Then Return
        SaveSettings()

    End Sub

    ''' <summary>
    ''' Returns False only when the URL test fails. The delay and format settings after it are still
    ''' written in that case.
    ''' </summary>
    Private Function SaveSettings() As Boolean
        Dim bReturn As Boolean = True

        If _IsDirty Then
            ' The module values are assigned before the test runs. If the test reports an error,
            ' they are rolled back to the values held before this save.
            Dim strURL_RalveVio_Api As String = RalveVioModule.URL_RalveVio_Api
            Dim strURL_RalveVio_PracticeAdmin As String = RalveVioModule.URL_RalveVio_PracticeAdmin
            RalveVioModule.URL_RalveVio_Api = txtURL_RalveVio_Api.Text.Trim
            RalveVioModule.URL_RalveVio_PracticeAdmin = txtURL_RalveVio_PracticeAdmin.Text.Trim

            ' An empty string counts as a passed test, and any other text is the error shown to
            ' the user.
            Dim strREsult As String = RalveVioModule.ShowWebsite_RalveVio
            If strREsult <> "" Then
                RalveVioModule.URL_RalveVio_Api = strURL_RalveVio_Api
                RalveVioModule.URL_RalveVio_PracticeAdmin = strURL_RalveVio_PracticeAdmin
                strREsult &= Environment.NewLine
                strREsult &= Environment.NewLine
                strREsult &= "Let op het exact juiste gebruik van hoofd- en kleine letters!"
                strREsult &= Environment.NewLine
                strREsult &= Environment.NewLine
                strREsult &= "Klik op 'Herstellen' om de oude waarde over te nemen of voer een andere waarde in."

                MsgBox(strREsult, MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                ' _IsDirty stays True because the text boxes still differ from the rolled-back
                ' values, so Save stays enabled.
                bReturn = False
            Else
                strREsult = "De website reageert correct."
                strREsult &= Environment.NewLine
                strREsult &= Environment.NewLine
                strREsult &= "De waarden zijn opgeslagen."

                MsgBox(strREsult, MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")

                ' Writing the trimmed stored values back makes the text boxes match exactly, so
                ' the final SetSaveEnabled clears _IsDirty.
                m_bNoRecurrency = True
                txtURL_RalveVio_Api.Text = URL_RalveVio_Api
                txtURL_RalveVio_PracticeAdmin.Text = URL_RalveVio_PracticeAdmin
                m_bNoRecurrency = False
                _HasBeenSaved = True
            End If
        End If

        If _IsDirty_DelayTimeInMonths Then
            ' The index is compared again because the flag alone may be stale. The combo index is
            ' the stored number itself, e.g. index 6 stores 6.
            If DelayTimeInMonths <> comboBoxDelayTime.SelectedIndex Then
                RalveVioModule.DelayTimeInMonths = comboBoxDelayTime.SelectedIndex
                ' IIf picks the singular only for exactly 1, e.g. 1 gives "1 maand" and 3 gives "3
                ' maanden". Index 24 is reported as "24 maanden" even though its item reads "of
                ' meer".
                MsgBox(String.Format("De waarde {0} {1} voor" & Environment.NewLine & Environment.NewLine &
                                     " - Aantal maanden wachttijd voor hernieuwde verzending e-mail verzoek invullen anamnese -" & Environment.NewLine & Environment.NewLine &
                                     "is opgeslagen.",
                                    DelayTimeInMonths,
                                    IIf(DelayTimeInMonths <> 1, "maanden", "maand")),
                        MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                        "MeldaVik")
                _IsDirty_DelayTimeInMonths = False
                _HasBeenSaved = True
            End If
        End If

        ' Same steps as the block above, for the second combo, whose items and message count
        ' weeks.
        If _IsDirty_DelayTimeInMonths_EMail Then
            If DelayTimeInMonths_EMail <> comboBoxDelayTime_EMail.SelectedIndex Then
                RalveVioModule.DelayTimeInMonths_EMail = comboBoxDelayTime_EMail.SelectedIndex
                MsgBox(String.Format("De waarde {0} {1} voor" & Environment.NewLine & Environment.NewLine &
                                     " - Aantal weken wachttijd voor hernieuwde verzending e-mail verzoek invullen vragenlijst -" & Environment.NewLine & Environment.NewLine &
                                     "is opgeslagen.",
                                    DelayTimeInMonths_EMail,
                                    IIf(DelayTimeInMonths_EMail <> 1, "weken", "week")),
                        MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                        "MeldaVik")
                _IsDirty_DelayTimeInMonths_EMail = False
                _HasBeenSaved = True
            End If
        End If

        If _IsDirty_IsHTML Then
            RalveVioModule.IsHTML = m_bIsHTML
            _IsDirty_IsHTML = False
            _HasBeenSaved = True
        End If

        ' Recomputes the Save and Reset buttons from the flags left after the steps above.
        SetSaveEnabled()
        Return bReturn
    End Function

#End Region

#Region "Show communication with drasatra website"
    Private Sub WindowSettings_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        ' These become the baseline for Reset. Only the Api URL is trimmed here.
        m_strURL_RalveVio_Api_Original = URL_RalveVio_Api.Trim()
        m_strURL_RalveVio_PracticeAdmin_Original = URL_RalveVio_PracticeAdmin

        txtURL_RalveVio_Api.Text = m_strURL_RalveVio_Api_Original
        txtURL_RalveVio_PracticeAdmin.Text = m_strURL_RalveVio_PracticeAdmin_Original

        ' This checkbox is written straight to OpenInSeparateWindow by its click handler and takes
        ' no part in Save.
        chkOpenInSeparateWindow.IsChecked = OpenInSeparateWindow

        ' Only the title and the label's text and colour depend on IsAdmin; the input controls are
        ' not locked here.
        If IsAdmin Then
            Me.Title = "Instelling verbinding drasatra | dental"
            lblIsAdmin.Content = "Overleg met de administrator voor veranderingen aan te brengen"
            lblIsAdmin.Foreground = Brushes.Red
        Else
            Me.Title = "Instelling verbinding drasatra | dental - ingelogd als behandelaar"
            lblIsAdmin.Content = "De verandering wordt getest voordat de verandering wordt opgeslagen"
            lblIsAdmin.Foreground = Brushes.Black
        End If

        ' Checking a radio button raises its Checked handler. That handler finds no difference
        ' from IsHTML, so it leaves _IsDirty_IsHTML False.
        If IsHTML = True Then
            m_bIsHTML = True
            radioButtonHTML.IsChecked = True
        Else
            m_bIsHTML = False
            radioButtonText.IsChecked = True
        End If

        ' 25 items are built: "0", "1", 22 items from 2 to 23, and "24 or more". Item n therefore
        ' stands for value n, for n from 0 to 24.
        With comboBoxDelayTime
            .Items.Clear()
            .Items.Add("0 maanden")
            .Items.Add("1 maand")
            For c = 2 To 23
                .Items.Add(c.ToString & " maanden")
            Next
            .Items.Add("24 maanden of meer")
            ' A stored value of 25 or more is outside the list, so nothing is selected and the
            ' selection handler does not run.
            If DelayTimeInMonths < .Items.Count Then .SelectedIndex = DelayTimeInMonths
        End With

        With comboBoxDelayTime_EMail
            .Items.Clear()
            .Items.Add("0 weken")
            .Items.Add("1 week")
            For c = 2 To 23
                .Items.Add(c.ToString & " weken")
            Next
            .Items.Add("24 weken of meer")
            If DelayTimeInMonths_EMail < .Items.Count Then .SelectedIndex = DelayTimeInMonths_EMail
        End With

    End Sub

    ''' <summary>
    ''' Unlike Save, Reset writes the default URLs to the stored values at once without testing
    ''' them. It also makes the defaults the new Reset baseline, which leaves Reset disabled
    ''' afterwards.
    ''' </summary>
    Private Sub BtnReset_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        If MsgBox("De oorspronkelijke waarden worden hersteld." & Environment.NewLine,
                  MsgBoxStyle.OkCancel + MsgBoxStyle.Question + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik") <> MsgBoxResult.Ok Then
            Return
        Else
            m_strURL_RalveVio_Api_Original = URL_RalveVio_Api_Default
            m_strURL_RalveVio_PracticeAdmin_Original = URL_RalveVio_PracticeAdmin_Default

            URL_RalveVio_Api = m_strURL_RalveVio_Api_Original
            URL_RalveVio_PracticeAdmin = m_strURL_RalveVio_PracticeAdmin_Original

            ' These assignments raise TextChanged, and the handlers call SetSaveEnabled because
            ' m_bNoRecurrency is False here.
            txtURL_RalveVio_Api.Text = m_strURL_RalveVio_Api_Original
            txtURL_RalveVio_PracticeAdmin.Text = m_strURL_RalveVio_PracticeAdmin_Original

            ' Checking the radio that matches the stored IsHTML undoes a pending format change,
            ' because its Checked handler clears _IsDirty_IsHTML. The delay combos are left as
            ' they are.
            If RalveVioModule.IsHTML Then
                radioButtonHTML.IsChecked = True
            Else
                radioButtonText.IsChecked = True
            End If

            SetSaveEnabled()
        End If
    End Sub

    Private Sub TxtURL_RalveVio_Api_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles txtURL_RalveVio_Api.TextChanged
        If Not m_bNoRecurrency Then SetSaveEnabled()
    End Sub

    Private Sub TxtURL_RalveVio_PracticeAdmin_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs) Handles txtURL_RalveVio_PracticeAdmin.TextChanged
        If Not m_bNoRecurrency Then SetSaveEnabled()
    End Sub

    ''' <summary>
    ''' Save is enabled when the URLs differ from the stored values or when any other dirty flag is
    ''' set. Reset is enabled when the URLs differ from the baseline.
    ''' </summary>
    Private Sub SetSaveEnabled()
        ' Only the text boxes are trimmed. An untrimmed stored URL with surrounding spaces
        ' therefore counts as changed.
        If txtURL_RalveVio_Api.Text.Trim = URL_RalveVio_Api And txtURL_RalveVio_PracticeAdmin.Text.Trim = URL_RalveVio_PracticeAdmin Then
            btnSave.IsEnabled = False
            _IsDirty = False
        Else
            btnSave.IsEnabled = True
            _IsDirty = True
        End If

        ' These flags can only turn Save on. They are cleared by their own handlers or by
        ' SaveSettings, not here.
        If _IsDirty_DelayTimeInMonths Then
            btnSave.IsEnabled = True
        End If

        If _IsDirty_DelayTimeInMonths_EMail Then
            btnSave.IsEnabled = True
        End If

        If _IsDirty_IsHTML Then
            btnSave.IsEnabled = True
        End If

        If txtURL_RalveVio_Api.Text.Trim = m_strURL_RalveVio_Api_Original And txtURL_RalveVio_PracticeAdmin.Text.Trim = m_strURL_RalveVio_PracticeAdmin_Original Then
            btnReset.IsEnabled = False
        Else
            btnReset.IsEnabled = True
        End If

    End Sub

#End Region

#Region "Parameter open/close"
    ''' <summary>
    ''' This takes effect immediately and sets no dirty flag, so Close and Closing never ask about
    ''' it.
    ''' </summary>
    Private Sub ChkOpenInSeparateWindow_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If chkOpenInSeparateWindow.IsChecked Then
            OpenInSeparateWindow = True
        Else
            OpenInSeparateWindow = False
        End If
    End Sub
#End Region

#Region "Parameter delay period for repeating website requests"
    ''' <summary>
    ''' The flag is cleared again when the user returns to the stored value. The SetSaveEnabled call
    ''' afterwards decides the final button state anyway.
    ''' </summary>
    Private Sub ComboBoxDelayTime_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        If DelayTimeInMonths <> comboBoxDelayTime.SelectedIndex Then
            _IsDirty_DelayTimeInMonths = True
            btnSave.IsEnabled = True
        Else
            _IsDirty_DelayTimeInMonths = False
        End If
        SetSaveEnabled()

    End Sub

    Private Sub ComboBoxDelayTime_EMail_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        If DelayTimeInMonths_EMail <> comboBoxDelayTime_EMail.SelectedIndex Then
            _IsDirty_DelayTimeInMonths_EMail = True
            btnSave.IsEnabled = True
        Else
            _IsDirty_DelayTimeInMonths_EMail = False
        End If
        SetSaveEnabled()
    End Sub

#End Region

#Region "HTML or Text"
    ''' <summary>
    ''' Only a switch away from the stored IsHTML marks the format dirty. Switching back clears the
    ''' flag but leaves m_bIsHTML as it was, which is harmless because SaveSettings ignores
    ''' m_bIsHTML when the flag is clear.
    ''' </summary>
    Private Sub RadioButtonText_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If IsHTML = True Then
            _IsDirty_IsHTML = True
            m_bIsHTML = False
            btnSave.IsEnabled = True
        Else
            _IsDirty_IsHTML = False
        End If
        SetSaveEnabled()
    End Sub

    ''' <summary>
    ''' Mirror of the Text handler: selecting HTML while IsHTML is False records True as the pending
    ''' value.
    ''' </summary>
    Private Sub RadioButtonHTML_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If IsHTML = False Then
            _IsDirty_IsHTML = True
            m_bIsHTML = True
            btnSave.IsEnabled = True
        Else
            _IsDirty_IsHTML = False
        End If
        SetSaveEnabled()
    End Sub

#End Region

End Class
