Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports Newtonsoft.Json.Linq

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Loads the patient's treatment history and triage from the practice database, then reads
    ''' the practice and care professional. It makes sure practice, care professional and
    ''' patient exist at the questionnaire service, creating them when needed, and fills the
    ''' window from the patient overview. Every path returns Nothing, so results reach callers
    ''' only through CurrentPatient, CurrentPractice, CurrentBehandelaar and the other Current
    ''' fields. CurrentPatient must be set before the call, because every step reads it. Each
    ''' failing step shows its own message, marks CurrentPatient and returns early. A positive
    ''' iOperator_ID selects that operator; zero or less derives the practice from the patient's
    ''' MeldaVikNr. lPractice_NumberOfPatients is only sent when a practice is created, and is
    ''' stored on CurrentPractice. With m_bOpenFromTabPoint the patient is added to
    ''' CurrentPatienten for the list view instead of filling the single-patient view.
    ''' </summary>
    Private Async Function Show_Patient(ByVal iOperator_ID As Integer, ByVal lPractice_NumberOfPatients As Integer, ByVal iPatient_ID As Integer) As Task(Of Request.Patient)

        ' Declared at method level so it survives all the service Try blocks below. It is filled
        ' from the access/Get reply, sent as Token in the practice/create body, and finally copied
        ' to CurrentPatient.Token. In list mode that stored token decides whether the patient is
        ' added to CurrentPatienten at all.
        Dim sTokenBerichtenOverzicht As String = String.Empty
        ' One sql string serves both database queries: first the treatment history for
        ' iPatient_ID, later the operator and practice lookup. Each query starts by resetting or
        ' reassigning this variable, so the second query never inherits text from the first.
        Dim sql As String = String.Empty

        ' Progress text for the patient panel. Every failure path later replaces it with a message
        ' starting with "<error>". The database handlers below also write the same short text into
        ' lblClickFirst and the status bar.
        lblPatientgegevens.Content = "Patiëntgegevens opvragen..."
        ' The status bar is updated at each stage (database, practice, care professional, patient,
        ' overview), so the user can see which call is slow. The outer Finally further down
        ' replaces whatever is shown here with "Gereed".
        lblStatusBarAccesstext.Content = "Database openen... aantal verzonden e-mails aan drasatra | dental"

        ' The progress bar is started only outside the m_bOpenFromTabPoint list mode; the
        ' Finally at the end uses the same condition to reset it.
        If Not m_bOpenFromTabPoint Then
            ' Visible, width 150 and IsIndeterminate together turn the bar into an animated busy
            ' indicator. Every failure path undoes all three settings: hidden, width 0 and not
            ' indeterminate.
            ProgressBar.Visibility = Visibility.Visible
            ProgressBar.Width = 150
            ProgressBar.IsIndeterminate = True
        End If

        ' One command variable is reused for both queries. Each use creates a new OleDbCommand on
        ' the shared connection con, so nothing from the first command carries over to the second.
        Dim oleDbCmd As OleDb.OleDbCommand
        sql = ""

        ' The three tables are joined through equality tests in the WHERE clause, which acts as an
        ' inner join. A treatment item whose TariffPrivate_ID has no row in TariffPrivate is not
        ' returned, and neither is an item whose treatment is missing.
        sql = sql & "SELECT "
        sql = sql & "Treatment.Treatment_ID, "
        sql = sql & "Treatment.TreatmentDate, "
        sql = sql & "Treatment.Patient_ID, "
        sql = sql & "Item.AmountElementSurfaces, "
        sql = sql & "Item.ID, "
        sql = sql & "Item.TariffPrivate_ID, "
        sql = sql & "Item.Authorization_Number, "
        sql = sql & "TariffPrivate.Description_Dutch "
        sql = sql & "FROM Treatment, Item, TariffPrivate "
        sql = sql & "WHERE "
        sql = sql & "Treatment.Treatment_ID = Item.Treatment_ID "
        ' Correction values 0 and 1 pass. Treatments with Correction 2 or higher are excluded from
        ' both the date scan and the history list.
        sql = sql & "AND Treatment.Correction < 2 "
        sql = sql & "AND Item.TariffPrivate_ID = TariffPrivate.TariffPrivate_ID "
        sql = sql & "AND Item.AmountElementSurfaces > 0 "
        sql = sql & "AND "
        ' Besides the codes handled one by one in the loop, the list takes tariffs in the
        ' ranges 5811-5898, 1000001-1099998, 1100001-1199998 and 1200001-1201998. The bounds
        ' themselves are excluded by the strict comparisons.
        sql = sql & "("
        ' The single codes 5077, 5078 and 5910 are matched exactly. Together with the ranges,
        ' these are the only tariffs that can reach the date scan or the history list; the
        ' database filters out every other tariff before the loop sees it.
        sql = sql & "(Item.TariffPrivate_ID = 5077) "
        sql = sql & "OR "
        sql = sql & "(Item.TariffPrivate_ID = 5078 ) "
        sql = sql & "OR "
        sql = sql & "((Item.TariffPrivate_ID > 5810) "
        sql = sql & "AND "
        sql = sql & "(Item.TariffPrivate_ID < 5899)) "
        sql = sql & "OR "
        sql = sql & "(Item.TariffPrivate_ID = 5910) "
        sql = sql & "OR "
        sql = sql & "((Item.TariffPrivate_ID > 1100000) "
        sql = sql & "AND "
        sql = sql & "(Item.TariffPrivate_ID < 1199999)) "
        sql = sql & "OR "
        sql = sql & "((Item.TariffPrivate_ID > 1000000) "
        sql = sql & "AND "
        sql = sql & "(Item.TariffPrivate_ID < 1099999)) "
        sql = sql & "OR "
        sql = sql & "((Item.TariffPrivate_ID > 1200000) "
        sql = sql & "AND "
        sql = sql & "(Item.TariffPrivate_ID < 1201999)) "
        sql = sql & ")"
        ' iPatient_ID is an Integer, so its ToString yields only digits and an optional minus
        ' sign. A patient without matching rows gives an empty reader, which leaves every date at
        ' its marker and the history list empty.
        sql = sql & "AND Patient_ID = " & iPatient_ID.ToString & " "
        ' The loop keeps the first date it meets per code, so it depends on newest-first
        ' order. Rows with equal dates are ordered by Treatment_ID, highest first.
        sql = sql & "ORDER BY Treatment.TreatmentDate DESC, Treatment.Treatment_ID DESC"

        ' con is the window's shared OleDb connection. Both queries in this method go through it,
        ' and the method never closes it, so the next call finds it open.
        oleDbCmd = New OleDb.OleDbCommand(sql, con)
        ' Starting at Nothing lets the Finally of this block tell whether ExecuteReader ever
        ' returned a reader before it tries to close one.
        Dim rsData As OleDb.OleDbDataReader = Nothing

        Try

            ' Opens the shared connection only when it is closed, and leaves it open for the
            ' next query.
            If (oleDbCmd.Connection.State And ConnectionState.Open) = 0 Then
                ' The test is a bitwise one on State: any state that includes the Open flag skips
                ' this call, so an already open connection is simply reused.
                oleDbCmd.Connection.Open()
            End If

            'execute the reader and get a OleDBDataReader object
            rsData = oleDbCmd.ExecuteReader(CommandBehavior.Default)

            ' "-" is what the patient record shows when no e-mail of that kind was found. It is
            ' replaced with a dd/MM/yyyy text only when the matching date differs from the
            ' 1/1/1900 marker.
            Dim sEMailNieuweAnamnese As String = "-"
            Dim sEMailInschrijven As String = "-"

            ' 1/1/1900 marks "not found". Day and month are both 1, so it converts to the same
            ' date in day-first and month-first cultures, and the checks below compare against
            ' the same literal.
            Dim dateEMailNieuweAnamnese As Date = "1/1/1900"
            Dim dateEMailInschrijven As Date = "1/1/1900"
            ' The two consent dates are compared only with each other and with the marker further
            ' down. They are never shown and do not leave this block.
            Dim dateToestemmingNee As Date = "1/1/1900"
            Dim dateToestemmingJa As Date = "1/1/1900"

            ' Reset to 0 before the scan. It only becomes 1, 2 or 3 when a 5862, 5863 or 5864
            ' row is newer than m_dateCovid_Last.
            m_lCovid_Current = 0
            ' m_dateCovid_Last is a window field, not a local. Besides this scan, the service
            ' triage section further down compares it with today's date to decide whether the
            ' service value is shown as the previous value.
            m_dateCovid_Last = "1/1/1900"

            ' Collects every treatment item whose tariff is none of the seven status codes handled
            ' in the Select below. It becomes CurrentHistorie after the loop, in the newest-first
            ' order of the query.
            Dim l_Behandeling_List As List(Of Request.Behandeling) = New List(Of Request.Behandeling)()
            'Read the data from the query
            Do While rsData.Read = True

                ' Rows without a treatment date are skipped and never enter the history list.
                If Not rsData("TreatmentDate").ToString = "" Then

                    ' The query returns the newest rows first. For each of these codes the
                    ' first row therefore sets the date, and older rows fail the ">=" test; a
                    ' row on the same date as the stored one is skipped as well. Every branch
                    ' ends in Continue Do, so rows with these seven codes never reach the
                    ' history list.
                    Select Case CInt(rsData("TariffPrivate_ID"))

                        ' Each TariffPrivate constant is compared with CInt of the column. A NULL
                        ' TariffPrivate_ID throws on that conversion and ends in the generic Catch
                        ' of this block, which reports that the database could not be opened.
                        Case TariffPrivate.EMailVerzonden_Inschrijven

                            ' With dateEMailInschrijven still at the marker, the first row of this
                            ' code stores its date. Every later row of the same code is as old or
                            ' older and fails this test, so only the newest date survives the
                            ' scan.
                            If dateEMailInschrijven >= CDate(rsData("TreatmentDate")) Then Continue Do
                            dateEMailInschrijven = CDate(rsData("TreatmentDate"))
                            Continue Do

                        Case TariffPrivate.EMailVerzonden_NieuweAnamnese

                            ' The same newest-first rule applies to the NieuweAnamnese e-mail. Its
                            ' date later decides EMail_HasBeenSent and is compared with the
                            ' DelayTimeInMonths cutoff.
                            If dateEMailNieuweAnamnese >= CDate(rsData("TreatmentDate")) Then Continue Do
                            dateEMailNieuweAnamnese = CDate(rsData("TreatmentDate"))
                            Continue Do

                        Case TariffPrivate.Toestemming_Ja

                            ' The consent-yes date only matters when a consent-no date exists; it
                            ' is the value the no-date has to beat in the check after the loop.
                            If dateToestemmingJa >= CDate(rsData("TreatmentDate")) Then Continue Do
                            dateToestemmingJa = CDate(rsData("TreatmentDate"))
                            Continue Do

                        Case TariffPrivate.Toestemming_Nee

                            If dateToestemmingNee >= CDate(rsData("TreatmentDate")) Then Continue Do
                            dateToestemmingNee = CDate(rsData("TreatmentDate"))
                            Continue Do

                        Case TariffPrivate.Covid_A1

                            ' m_dateCovid_Last is reset to 1/1/1900 before the scan.
                            ' Only a row strictly newer than its current value sets it and
                            ' m_lCovid_Current. Of two triage rows on the same day, the one
                            ' read first (the higher Treatment_ID) wins.
                            If m_dateCovid_Last >= CDate(rsData("TreatmentDate")) Then Continue Do
                            ' The date and the code are set together, so m_lCovid_Current always
                            ' describes the row that set m_dateCovid_Last.
                            m_dateCovid_Last = CDate(rsData("TreatmentDate"))
                            m_lCovid_Current = 1
                            Continue Do

                        Case TariffPrivate.Covid_A2

                            If m_dateCovid_Last >= CDate(rsData("TreatmentDate")) Then Continue Do
                            ' The three triage codes share one date. A newer A2 row therefore
                            ' replaces an older A1 row, and an older row of any of the three never
                            ' changes the stored code.
                            m_dateCovid_Last = CDate(rsData("TreatmentDate"))
                            m_lCovid_Current = 2
                            Continue Do

                        Case TariffPrivate.Covid_B

                            If m_dateCovid_Last >= CDate(rsData("TreatmentDate")) Then Continue Do
                            m_dateCovid_Last = CDate(rsData("TreatmentDate"))
                            m_lCovid_Current = 3
                            Continue Do

                    End Select
                    ' Only rows whose tariff is none of the seven codes above reach this
                    ' point. Authorization_Number and Description_Dutch go through CStr, so a
                    ' NULL in either throws, and the Catch below reports that the database
                    ' could not be opened.
                    l_Behandeling_List.Add(New Request.Behandeling With {
                                       .Treatment_Treatment_ID = CInt(rsData("Treatment_ID")),
                                       .Treatment_TreatmentDate = CDate(rsData("TreatmentDate")),
                                       .Item_TariffPrivate_ID = CInt(rsData("TariffPrivate_ID")),
                                       .Item_ID = CInt(rsData("ID")),
                                       .Item_AmountElementSurfaces = CInt(rsData("AmountElementSurfaces")),
                                       .Item_Authorization_Number = CStr(rsData("Authorization_Number")),
                                       .TariffPrivate_Description = CStr(rsData("Description_Dutch"))
                                   })

                End If

            Loop

            ' The reader must be closed before the next command runs on the same connection,
            ' because ADO.NET allows only one open reader per connection.
            rsData.Close()

            ' CurrentHistorie is replaced even when a later step fails and the method returns
            ' early.
            CurrentHistorie = New Request.Historie With {
                        .Behandelingen = l_Behandeling_List
                    }

            ' sContent becomes the caption of the database triage label. An expired triage appends
            ' " [Herbevragen verplicht]" to it before it is written out below.
            Dim sContent As String = "Covid triage in MeldaVik: "

            ' These two texts go to the database triage value and date labels. The code decides
            ' the value text; the date text collects the date, any expiry note and the advice.
            Dim sCovid_Value As String = String.Empty
            Dim sCovid_Date As String = String.Empty

            ' 0 means no triage row newer than m_dateCovid_Last was found, and regular care is
            ' then not advised.
            If m_lCovid_Current = 0 Then

                ' A red value, "niet bepaald" and the advice against regular care together form
                ' the display when no triage row was found for this patient.
                lblCovid_Value_MeldaVik.Foreground = New SolidColorBrush(Colors.Red)
                sCovid_Value = "niet bepaald"
                sCovid_Date = "Geen reguliere mondzorg uitvoeren"
                ' The service triage caption is made bold when no database triage exists. In the
                ' single-patient view the service section further down sets it back to normal
                ' weight.
                lblCovid_Tekst_Drasatra.FontWeight = FontWeights.Bold

            Else

                ' In .NET formatting the "/" in this pattern is the current culture's date
                ' separator, so under Dutch settings the text reads as dd-MM-yyyy.
                sCovid_Date = "op " & Format(m_dateCovid_Last, "dd/MM/yyyy")
                ' Black is only the starting colour; the expiry test and the A2 and B branches
                ' below may turn it red.
                lblCovid_Value_MeldaVik.Foreground = New SolidColorBrush(Colors.Black)

                Dim bDateExpired As Boolean = False

                If m_dateCovid_Last <> CDate("1/1/1900") Then

                    ' Today at midnight. A triage dated today is still valid; one dated
                    ' yesterday is expired.
                    Dim dateToday As Date = CDate(Date.Today.ToShortDateString)

                    ' Example: a triage recorded yesterday, at any hour, is earlier than today at
                    ' midnight and counts as expired. One recorded today compares equal or later
                    ' and stays valid.
                    If m_dateCovid_Last < dateToday Then

                        sCovid_Date &= " - Datum verlopen"
                        ' sContent has not been written to its label yet, so this suffix ends up
                        ' on the triage caption set a few lines below.
                        sContent &= " [Herbevragen verplicht]"

                        lblCovid_Value_MeldaVik.Foreground = New SolidColorBrush(Colors.Red)

                        bDateExpired = True

                    End If

                End If

                ' Code 1 shows A1 in black unless the date has expired. Codes 2 and 3 show A2
                ' and B, always in red; any other non-zero code is shown as B.
                If m_lCovid_Current = 1 Then
                    sCovid_Value = "A1"
                    If bDateExpired = False Then
                        ' Only an unexpired A1 gets the regular-care advice. An expired triage
                        ' gets the same refusal text for all three codes.
                        sCovid_Date &= " - Reguliere mondzorg uitvoeren"
                    Else
                        sCovid_Date &= " - Behandeling niet toegestaan zonder triage"
                    End If
                ElseIf m_lCovid_Current = 2 Then
                    lblCovid_Value_MeldaVik.Foreground = New SolidColorBrush(Colors.Red)
                    sCovid_Value = "A2"
                    If bDateExpired = False Then
                        sCovid_Date &= " - Mondzorg is mogelijk na verdere anamnese en risico inschatting door mondzorgprofessional in samenspraak met de patiënt"
                    Else
                        sCovid_Date &= " - Behandeling niet toegestaan zonder triage"
                    End If
                Else
                    lblCovid_Value_MeldaVik.Foreground = New SolidColorBrush(Colors.Red)
                    sCovid_Value = "B"
                    If bDateExpired = False Then
                        sCovid_Date &= " - Zorg zoveel mogelijk uitstellen"
                    Else
                        sCovid_Date &= " - Behandeling niet toegestaan zonder triage"
                    End If
                End If
                ' With a database triage present, the service caption loses any bold weight and is
                ' shown at normal weight.
                lblCovid_Tekst_Drasatra.FontWeight = FontWeights.Normal

            End If

            lblCovid_Tekst_MeldaVik.Content = sContent
            ' The value is shown at 14 points in both branches; the service triage value further
            ' down uses the same size.
            lblCovid_Value_MeldaVik.FontSize = 14
            lblCovid_Value_MeldaVik.Content = sCovid_Value
            lblCovid_Date_MeldaVik.Content = sCovid_Date

            ' Applies when the latest 5812 row is newer than the latest 5811 row, or when no
            ' 5811 row exists so that date stays at 1/1/1900. The patient is then shown as not
            ' consenting, and nothing is sent to the questionnaire service.
            If dateToestemmingNee <> CDate("1/1/1900") Then

                ' The comparison is strict. When the no-date and the yes-date fall on the same day
                ' it is False, consent counts as given, and the method goes on to the service
                ' steps.
                If dateToestemmingNee > dateToestemmingJa Then

                    ' "n.v.t." fills the status fields the list shows for this patient.
                    ' PracticeAgb also gets "n.v.t." because no practice has been looked up at
                    ' this point.
                    CurrentPatient.StatusActivated = "n.v.t."
                    CurrentPatient.PatientStatus = "n.v.t."
                    CurrentPatient.PracticeAgb = "n.v.t."
                    CurrentPatient.AnamneseDatum_Drasatra = "-"
                    CurrentPatient.EMail_HasBeenSent = "Patiënt niet akkoord"
                    CurrentPatient.EMail_Type = "n.v.t."

                    ' The start-up text is hidden in both display modes before the consent result
                    ' is shown.
                    lblStartUP.Visibility = Visibility.Hidden

                    If m_bOpenFromTabPoint Then

                        ' CurrentPatienten only grows. Each call in list mode appends one patient,
                        ' whatever the outcome, so the list holds one row per patient processed.
                        CurrentPatienten.Add(CurrentPatient)

                        ' The _Exists labels belong to the list view. Their texts describe the
                        ' last patient processed, and each later patient overwrites them.
                        With lbl_URL_Exists
                            .Content = "Patiënt niet akkoord"
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_StatusPatient_Exists
                            .Content = CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_InformatieDatum_Exists
                            .Content = "Datum afwijzing " & Format(dateToestemmingNee, "dd/MM/yyyy")
                            .Visibility = Visibility.Visible
                        End With

                        With datagridPatienten

                            ' Assigning the same list again and calling Items.Refresh makes the
                            ' grid re-read its source, so the patient just appended shows up as a
                            ' new row.
                            .ItemsSource = CurrentPatienten
                            .Items.Refresh()

                            ' Only Hidden is switched to Visible; a grid that is Collapsed stays
                            ' collapsed.
                            If .Visibility = System.Windows.Visibility.Hidden Then .Visibility = System.Windows.Visibility.Visible

                        End With

                    Else 'Not m_bOpenFromTabPoint

                        ' lblAanschrijfnaam is set through its Text property, unlike the labels
                        ' around it, which use Content.
                        With lblAanschrijfnaam
                            .Text = CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam
                            .Visibility = Visibility.Visible
                        End With

                        With lblAnamnese_Tekst
                            .Content = "Laatste wijziging drasatra | dental:"
                            .Visibility = Visibility.Visible
                        End With

                        With lblAnamnese_Value

                            ' The Asa value label is emptied and reset to 12-point black, the same
                            ' neutral state the later failure paths use.
                            .Content = ""
                            .FontSize = 12
                            .FontWeight = FontWeights.Normal
                            .Foreground = New SolidColorBrush(Colors.Black)
                            .Visibility = Visibility.Visible

                        End With

                        lblAnamnese_Date.Content = "niet bepaald"

                        With lblPatientgegevens
                            ' The patient panel text keeps the "<error>" prefix that every failure
                            ' path in this method uses.
                            .Content = "<error>De patiënt heeft geen toestemming gegeven voor inzien van gegevens bij drasatra | dental"
                            .Visibility = System.Windows.Visibility.Visible
                        End With

                        lblClickFirst.Content = "De patiënt heeft geen toestemming gegeven voor inzien van gegevens bij drasatra | dental"
                        lblStartUP.Content = "De patiënt heeft geen toestemming gegeven voor inzien van gegevens bij drasatra | dental"

                        ' lbl_URL normally carries the activation status; here it tells the user
                        ' how consent can still be recorded.
                        With lbl_URL
                            .Content = "In MeldaVik kan de toestemming alsnog worden gegeven als 'Status opname'"
                            .Visibility = System.Windows.Visibility.Visible
                        End With

                        With btnSendMail
                            ' The send button stays visible but disabled, so no invitation can be
                            ' sent for a patient who has not given consent.
                            .Visibility = System.Windows.Visibility.Visible
                            .IsEnabled = False          'moet vanuit VBA worden gedaan daarom hier niet aan, maar aan aan worden gezet
                        End With

                    End If
                    ' This return happens before the Try that owns the Finally further down,
                    ' so that Finally does not reset the status text or cursor for it.
                    Return Nothing

                End If
            End If

            ' The texts are filled only for dates actually found; a patient with no such e-mail
            ' keeps "-".
            If dateEMailNieuweAnamnese <> CDate("1/1/1900") Then
                sEMailNieuweAnamnese = Format(dateEMailNieuweAnamnese, "dd/MM/yyyy")
            End If

            If dateEMailInschrijven <> CDate("1/1/1900") Then
                sEMailInschrijven = Format(dateEMailInschrijven, "dd/MM/yyyy")
            End If

            ' The cutoff is Now minus DelayTimeInMonths months, and the 1/1/1900 marker never
            ' passes it. The middle branch applies only with m_bOpenFromTabPoint; it takes
            ' EMail_HasBeenSent from the 5077 date instead of the 5078 date.
            If dateEMailNieuweAnamnese >= DateAdd(DateInterval.Month, -DelayTimeInMonths, Now) Then
                CurrentPatient.EMail_HasBeenSent = sEMailNieuweAnamnese
                ' Each status text is assigned before the patient's EMailToSent or EMailToRecieved
                ' result is stored in the matching flag, and all three branches keep that order.
                CurrentPatient.EMail2Send = CurrentPatient.EMailToSent()
                CurrentPatient.EMail_HasBeenRecieved = sEMailInschrijven
                CurrentPatient.EMailRecieved = CurrentPatient.EMailToRecieved()

            ElseIf dateEMailInschrijven >= DateAdd(DateInterval.Month, -DelayTimeInMonths, Now) And m_bOpenFromTabPoint Then
                'bij open vanuit TabPoint
                CurrentPatient.EMail_HasBeenSent = sEMailInschrijven
                CurrentPatient.EMail2Send = CurrentPatient.EMailToSent()
                CurrentPatient.EMail_HasBeenRecieved = sEMailInschrijven
                CurrentPatient.EMailRecieved = CurrentPatient.EMailToRecieved()

            Else
                ' The first and the last branch assign the same values; only the middle branch, in
                ' list mode, uses the Inschrijven date for EMail_HasBeenSent.
                CurrentPatient.EMail_HasBeenSent = sEMailNieuweAnamnese
                CurrentPatient.EMail2Send = CurrentPatient.EMailToSent()
                CurrentPatient.EMail_HasBeenRecieved = sEMailInschrijven
                CurrentPatient.EMailRecieved = CurrentPatient.EMailToRecieved()

            End If

        Catch exError As OleDb.OleDbException

            ' Caught apart from other exceptions but handled the same way: the status bar,
            ' lblClickFirst and the patient panel get the short text, and the dialog adds the
            ' provider's message.
            Dim sErrorString As String = "Aantal e-mails verzonden aan drasatra | dental: de MeldaVik database met behandelingen niet worden geopend"

            lblStatusBarAccesstext.Content = sErrorString
            lblClickFirst.Content = sErrorString
            lblPatientgegevens.Content = "<error>" & sErrorString
            lblPatientgegevens.Visibility = System.Windows.Visibility.Visible

            ' The period and the exception text are added after the labels were set, so they
            ' appear in the message box only.
            sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

            ' This block lies outside the outer Try, so the outer Finally does not run for these
            ' returns. The progress bar is therefore reset here explicitly, in both display modes.
            ProgressBar.Visibility = System.Windows.Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False

            MsgBox(sErrorString,
                   MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                   "MeldaVik")

            ' A database failure is marked on the patient as "Geen database", distinct from the
            ' "Geen verbinding" used for service failures further down. Since the method returns
            ' Nothing, callers can only tell the failing stage apart through this field.
            CurrentPatient.ActivationUrl = "Geen database"
            Return Nothing

        Catch exError As Exception

            Dim sErrorString As String = "Aantal e-mails verzonden aan drasatra | dental: de MeldaVik database met behandelingen kan niet worden geopend"

            lblStatusBarAccesstext.Content = sErrorString
            lblPatientgegevens.Content = "<error>" & sErrorString
            lblPatientgegevens.Visibility = System.Windows.Visibility.Visible
            lblClickFirst.Content = sErrorString

            sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

            ProgressBar.Visibility = System.Windows.Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False

            MsgBox(sErrorString,
                   MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                   "MeldaVik")

            CurrentPatient.ActivationUrl = "Geen database"
            Return Nothing

        Finally
            ' A row that fails to read leaves the reader open; it is closed here so the shared
            ' connection can run the next command.
            If rsData IsNot Nothing Then rsData.Close()
        End Try

        Try

            oleDbCmd = New OleDb.OleDbCommand(sql, con)

            ' From here on everything runs inside the outer Try, whose Finally restores the
            ' cursor, the label colours and the "Gereed" status on each return.
            lblStatusBarAccesstext.Content = "Database openen... praktijk en behandelaar"

            ' The aliases given here are the names the reader loop uses. Operator columns give the
            ' care professional, Profession gives the raw specialty text, Practice gives the mail
            ' settings and PracticeSpecific_4, and Declarant gives the practice AGB.
            sql = "Select "
            sql = sql & "Operator.Operator_ID AS Operator_ID, "
            sql = sql & "Operator.Card_ID AS StartCard_ID, "
            ' This raw profession text is normalised in the loop below before it is sent to the
            ' service or stored on the patient.
            sql = sql & "Profession.Description_Dutch AS CareProfessional_Specialty, "
            sql = sql & "Profession.Profession_ID, "
            sql = sql & "Operator.Initials AS CareProfessional_Initials, "
            ' Prefix and last name are joined as stored, with no space added between them. The
            ' same joined value is the last fallback for the practice name.
            sql = sql & "Operator.Operator_Prefix + Operator.LastName AS OperatorLastName, "
            sql = sql & "Operator.Address, "
            sql = sql & "Operator.PostalCode, "
            sql = sql & "Operator.City, "
            sql = sql & "Operator.Telephone_1 As Telephone_1, "
            sql = sql & "Operator.Telephone_2 As Telephone_2, "
            sql = sql & "Operator.BIG_Number, "
            sql = sql & "Operator.E_Mail AS CareProfessional_Email, "
            sql = sql & "Operator.Practice_ID, "
            sql = sql & "Operator.Title_ID, "
            ' The trimmed prefix is followed directly by the trimmed code, so "12" and
            ' "345678" give "12345678".
            sql = sql & "LTRIM(RTRIM(Operator.RetirementCode_PreFix)) + LTRIM(RTRIM(Operator.RetirementCode)) AS Operator_Agb, "
            sql = sql & "Operator.PracticeNumber, "
            sql = sql & "Operator.InvoicePrivateOnOperator_ID, "
            sql = sql & "Operator.InvoiceInsuranceOnOperator_ID, "
            sql = sql & "Operator.BankName, "
            sql = sql & "Operator.BankNumber, "
            sql = sql & "Operator.PostOfficeBankNumber, "
            sql = sql & "Operator.Operator_Prefix, "
            sql = sql & "Operator.LastName, "
            sql = sql & "Practice.Practice_ID, "
            sql = sql & "Practice.Practice_Name, "
            sql = sql & "Practice.Address, "
            sql = sql & "Practice.PostalCode, "
            sql = sql & "Practice.City, "
            sql = sql & "Practice.Country_ID, "
            sql = sql & "Practice.E_Mail, "
            sql = sql & "Practice.Telephone_1, "
            sql = sql & "Practice.Telephone_2, "
            sql = sql & "Practice.Telephone_Mobile, "
            sql = sql & "Practice.PracticeSpecific_4, "
            sql = sql & "Practice.Fax, "
            sql = sql & "Practice.E_Mail_SMTPServer, "
            sql = sql & "Practice.E_Mail_SMTPServerPort, "
            sql = sql & "Practice.E_Mail_SendUserName, "
            sql = sql & "Practice.E_Mail_SendPassword, "
            sql = sql & "Declarant.Practice_ID ,"
            sql = sql & "Declarant.Operator_ID ,"
            sql = sql & "Declarant.PracticeNumber AS Practice_Agb, "
            ' The practice name falls back in two steps. With a blank practice name and a filled
            ' Address_Extension on the operator, the extension is used; with both blank, the
            ' operator's prefix and last name are joined as in OperatorLastName.
            sql = sql & "IIF((LTRIM(RTRIM('' + Practice.Practice_Name)) = ''), IIf((LTRIM(RTRIM('' + Operator.Address_Extension)) = ''), Operator.Operator_Prefix + Operator.LastName, Operator.Address_Extension), Practice.Practice_Name) AS Practice_Name, "
            ' Address, postal code, city and e-mail fall back, field by field, to the
            ' operator's own values when the practice value is blank after trimming.
            sql = sql & "IIF((LTRIM(RTRIM('' + Practice.Address)) = ''), Operator.Address, Practice.Address) AS Practice_Address, "
            sql = sql & "IIF((LTRIM(RTRIM('' + Practice.PostalCode)) = ''), Operator.PostalCode , Practice.PostalCode) AS Practice_PostalCode, "
            sql = sql & "IIF((LTRIM(RTRIM('' + Practice.City)) = ''), Operator.City , Practice.City) AS Practice_City, "
            sql = sql & "IIF((LTRIM(RTRIM('' + Practice.E_Mail)) = ''), Operator.E_Mail , Practice.E_Mail) AS Practice_Email "
            ' Operator appears twice: once as the selected care professional and once as
            ' Declarant. The commas form a cross product that the WHERE conditions below narrow
            ' down to matching rows.
            sql = sql & "FROM Operator, Profession, Practice, Operator AS Declarant "
            ' A positive iOperator_ID selects exactly that operator. Zero or less selects
            ' every operator of the practice derived from the patient's MeldaVikNr.
            If iOperator_ID > 0 Then         'normale situatie
                ' iOperator_ID is an Integer, so only digits reach the SQL text.
                sql = sql & "WHERE Operator.Operator_ID = " & iOperator_ID & " "
                sql = sql & "AND Operator.Profession_ID = Profession.Profession_ID "
                ' Operators with an Operator_ID of zero or less are never returned, in either
                ' branch.
                sql = sql & "AND Operator.Operator_ID > 0 "
                sql = sql & "AND Declarant.Practice_ID = Practice.Practice_ID "
                ' Declarant is the operator whose PracticeNumber becomes Practice_Agb and
                ' whose practice supplies the practice columns. It is the operator in
                ' InvoicePrivateOnOperator_ID when that is non-zero, otherwise the selected
                ' operator itself.
                sql = sql & "AND ((Declarant.Operator_ID = Operator.InvoicePrivateOnOperator_ID AND Operator.InvoicePrivateOnOperator_ID <> 0) "
                sql = sql & "OR (Declarant.Operator_ID = Operator.Operator_ID AND Operator.InvoicePrivateOnOperator_ID = 0)) "

            Else                    'voor het geval de meldavik database wordt opgeschoond (ervan uitgaande dat alle patienten van dezelfde praktijk zijn)

                ' Starts at 0 so a failed conversion in the Try below can be recognised
                ' afterwards.
                Dim Practice_ID As Integer = 0

                Try

                    ' Takes the characters at zero-based positions 1 and 2, so "P07123" gives
                    ' 7. A short, empty or non-numeric MeldaVikNr leaves 0, which becomes
                    ' practice 1 below.
                    Practice_ID = CInt(CurrentPatient.MeldaVikNr.Substring(1, 2))

                Catch ex As Exception

                End Try

                If Practice_ID = 0 Then Practice_ID = 1

                ' Without a condition on Operator_ID, this branch can return one row per
                ' qualifying operator of that practice, and the loop below keeps the values of the
                ' last one.
                sql = sql & "WHERE Operator.Practice_ID = " & Practice_ID.ToString & " "
                sql = sql & "AND Operator.Profession_ID = Profession.Profession_ID "
                sql = sql & "AND Operator.Operator_ID > 0 "
                sql = sql & "AND Declarant.Practice_ID = Practice.Practice_ID "
                sql = sql & "AND ((Declarant.Operator_ID = Operator.InvoicePrivateOnOperator_ID AND Operator.InvoicePrivateOnOperator_ID <> 0) "
                sql = sql & "OR (Declarant.Operator_ID = Operator.Operator_ID AND Operator.InvoicePrivateOnOperator_ID = 0)) "

            End If

            ' Starts from the global UseSSL; the parsing below can only change it to True.
            Dim Practice_UseSSL As Boolean = UseSSL

            ' Every value starts empty and is filled only from a row. With no rows, these empty
            ' strings are what the service calls below receive.
            Dim Practice_Agb As String = String.Empty
            Dim Practice_Name As String = String.Empty
            Dim Practice_Address As String = String.Empty
            Dim Practice_PostalCode As String = String.Empty
            Dim Practice_City As String = String.Empty
            Dim Practice_Email As String = String.Empty
            Dim Practice_E_Mail_SMTPServer As String = String.Empty
            Dim Practice_E_Mail_SMTPServerPort As String = String.Empty
            Dim Practice_E_Mail_SendUserName As String = String.Empty
            Dim Practice_E_Mail_SendPassword As String = String.Empty

            ' The care professional id is the operator's Operator_ID as text. It is sent to
            ' careprofessional/get and, for a new care professional, in the create body.
            Dim CareProfessional_Id As String = String.Empty
            Dim CareProfessional_Initials As String = String.Empty
            Dim CareProfessional_LastName As String = String.Empty
            Dim CareProfessional_Specialty As String = String.Empty

            Dim CareProfessional_BigNumber As String = String.Empty
            Dim CareProfessional_KnmtNumber As String = String.Empty
            Dim CareProfessional_AgbCode As String = String.Empty
            Dim CareProfessional_Email As String = String.Empty

            'Get practices from MeldaVik ODBC database

            oleDbCmd = New OleDb.OleDbCommand(sql, con)

            Try

                ' Same bitwise open test as in the first query; the connection is normally still
                ' open from there.
                If (oleDbCmd.Connection.State And ConnectionState.Open) = 0 Then
                    oleDbCmd.Connection.Open()
                End If

                'execute the reader and get a OleDBDataReader object
                rsData = oleDbCmd.ExecuteReader(CommandBehavior.Default)

                ' Holds the raw PracticeSpecific_4 text of the current row. Its lines can replace
                ' the practice's own mail settings.
                Dim sPracticeSpecific_4 As String = String.Empty

                Do While rsData.Read = True

                    ' Each row overwrites every value. When the practice branch returns
                    ' several operators, the last row read decides. With no rows every value
                    ' stays empty, and the service calls below run with an empty AGB.
                    iOperator_ID = rsData("Operator_ID").ToString

                    ' Practice_Agb is Declarant.PracticeNumber. It is the AGB the service uses to
                    ' find the practice in every later call and the value stored on the patient.
                    Practice_Agb = rsData("Practice_Agb").ToString

                    ' Practice_Name through Practice_City come from the IIF aliases, which fall
                    ' back to operator values when the practice value is blank.
                    Practice_Name = rsData("Practice_Name").ToString
                    Practice_Address = rsData("Practice_Address").ToString
                    Practice_PostalCode = rsData("Practice_PostalCode").ToString
                    Practice_City = rsData("Practice_City").ToString
                    ' ToString turns a NULL e-mail into an empty string, so after the space is
                    ' appended, the asterisks removed and the result trimmed, a missing address
                    ' ends up as "".
                    Practice_Email = rsData("Practice_Email").ToString() & " "
                    ' Asterisks are removed anywhere in the address, and surrounding spaces
                    ' are trimmed.
                    Practice_Email = Replace(Practice_Email, "*", "").Trim

                    ' Reset for every row, so one row's PracticeSpecific_4 settings never decide
                    ' the mail columns of the next row.
                    Dim bExtraDataUsed As Boolean = False

                    sPracticeSpecific_4 = rsData("PracticeSpecific_4").ToString
                    ' A text that separates lines with line feeds alone contains no vbCrLf and is
                    ' ignored here, so the practice's own mail columns are used.
                    If InStr(sPracticeSpecific_4, vbCrLf) > 0 Then
                        ' Splitting on vbCrLf.ToCharArray splits on CR and LF separately, so
                        ' every CRLF leaves an empty element between two lines: "A" CRLF "B"
                        ' gives {"A", "", "B"}. That is why values are read from the even
                        ' indexes 0, 2, 4, 6, 8 and 14, which are lines one to five and line
                        ' eight.
                        Dim s() As String = sPracticeSpecific_4.Split(vbCrLf.ToCharArray)
                        ' Example: "TRUE", server, port, user and password on five CRLF-separated
                        ' lines split into nine elements, indexes 0 to 8, so UBound is 8 and both
                        ' tests pass. Three lines give UBound 4, enough for this test but not for
                        ' the next one.
                        If UBound(s) > 2 Then
                            ' Only a first line of exactly "TRUE", with the five lines read
                            ' below present, makes this field supply the mail settings, and
                            ' that choice also turns SSL on.
                            If UBound(s) >= 8 AndAlso s(0) = "TRUE" Then
                                bExtraDataUsed = True
                                ' The values are taken as they stand, without trimming. The port
                                ' stays text; SendMail converts it with CInt when it is not blank.
                                Practice_E_Mail_SMTPServer = s(2)
                                Practice_E_Mail_SMTPServerPort = s(4)
                                Practice_E_Mail_SendUserName = s(6)
                                Practice_E_Mail_SendPassword = s(8)
                                ' Server, credentials and the SSL flag all come from this field
                                ' together, so an enabled first line always sends with SSL,
                                ' whatever the global UseSSL says.
                                Practice_UseSSL = True
                            End If
                            ' The eighth line, when present, can turn SSL on independently of
                            ' the first line.
                            ' Nothing here turns it off, so when neither flag is "TRUE" the
                            ' value taken from UseSSL stays.
                            If UBound(s) >= 14 AndAlso s(14) = "TRUE" Then Practice_UseSSL = True
                        End If
                    End If
                    ' Without usable settings in PracticeSpecific_4, the practice's own mail
                    ' columns are used.
                    If bExtraDataUsed = False Then
                        ' The practice's E_Mail_SMTPServer and the three mail columns after it are
                        ' the default source of the settings SendMail later uses.
                        Practice_E_Mail_SMTPServer = rsData("E_Mail_SMTPServer").ToString
                        Practice_E_Mail_SMTPServerPort = rsData("E_Mail_SMTPServerPort").ToString()
                        Practice_E_Mail_SendUserName = rsData("E_Mail_SendUserName").ToString
                        Practice_E_Mail_SendPassword = rsData("E_Mail_SendPassword").ToString
                    Else
                        ' Mail settings read from PracticeSpecific_4 survive only when the
                        ' server name contains one of the two tested host names, in any letter
                        ' case. For any other server the practice columns replace them, while
                        ' Practice_UseSSL stays True.
                        If InStr(LCase(Practice_E_Mail_SMTPServer), "zorgmail") > 0 Or InStr(LCase(Practice_E_Mail_SMTPServer), "lifeline") > 0 Then
                            'niets meer aanpassen
                        Else
                            ' The practice columns replace the PracticeSpecific_4 values here,
                            ' while bExtraDataUsed stays True and Practice_UseSSL keeps the True
                            ' set above.
                            Practice_E_Mail_SMTPServer = rsData("E_Mail_SMTPServer").ToString
                            Practice_E_Mail_SMTPServerPort = rsData("E_Mail_SMTPServerPort").ToString()
                            Practice_E_Mail_SendUserName = rsData("E_Mail_SendUserName").ToString
                            Practice_E_Mail_SendPassword = rsData("E_Mail_SendPassword").ToString
                        End If
                    End If

                    ' This is the same Operator_ID that was written into iOperator_ID at the top
                    ' of the loop. iOperator_ID is later stored on the patient as
                    ' CareProfessional_ID, so after this loop the parameter no longer holds the
                    ' caller's value.
                    CareProfessional_Id = rsData("Operator_ID").ToString
                    ' Initials and the joined last name are sent unchanged in the create body and
                    ' copied to the patient at the end.
                    CareProfessional_Initials = rsData("CareProfessional_Initials").ToString()
                    CareProfessional_LastName = rsData("OperatorLastName").ToString
                    CareProfessional_Specialty = rsData("CareProfessional_Specialty").ToString()
                    ' These substring tests run before the list below, and they ignore letter
                    ' case through ToUpper. "Preventie" is tested first, so
                    ' "Preventie-assistent" is not turned into "Tandartsassistent" by the
                    ' "Assistent" test.
                    If InStr(CareProfessional_Specialty.ToUpper, "Preventie".ToUpper) <> 0 Then
                        ' Example: "preventieassistente" contains PREVENTIE in upper case and
                        ' becomes "Preventie-assistent", which the Case list below then keeps.
                        CareProfessional_Specialty = "Preventie-assistent"
                    ElseIf InStr(CareProfessional_Specialty.ToUpper, "Assistent".ToUpper) <> 0 Then
                        CareProfessional_Specialty = "Tandartsassistent"
                    ElseIf InStr(CareProfessional_Specialty.ToUpper, "Receptionist".ToUpper) <> 0 Then
                        ' A receptionist is reported with the assistant specialty; the Case list
                        ' below accepts "Tandartsassistent" as it stands.
                        CareProfessional_Specialty = "Tandartsassistent"
                    End If

                    ' The names listed pass through unchanged. The two spellings without "ë"
                    ' become "Mondhygiënist", and any other specialty is sent as
                    ' "Tandartsassistent".
                    Select Case CareProfessional_Specialty

                        ' Case labels are whole-string matches, so a specialty passes through only
                        ' when it equals one of these texts exactly. An empty Case body keeps the
                        ' value as it is.
                        Case "Tandarts"

                        Case "MKA - chirurg"

                        Case "Parodontoloog"

                        Case "Endodontoloog"

                        Case "Pedodontoloog"

                        Case "Implantoloog"

                        Case "Gnatholoog"

                        Case "Orthodontist"

                        Case "Revalidatie arts"

                        Case "Medisch specialist"

                        Case "Psycholoog"

                        Case "Mondhygiënist"

                        ' Both spellings become "Mondhygiënist". This normalised text is what ends
                        ' up in the patient's CareProfessional_Specialty, which SendMail
                        ' lowercases and maps to its greeting texts.
                        Case "Mondhygienist", "Mondhygieniste"
                            CareProfessional_Specialty = "Mondhygiënist"

                        Case "Tandprotheticus"

                        Case "Tandartsassistent"

                        Case "Preventie-assistent"

                        Case "Stagiair"

                        Case "Student"

                        Case "Onbekend"

                        Case Else
                            ' Example: a profession stored as "Kaakchirurg" matches none of the
                            ' substring tests and none of the Case labels, so it is sent to the
                            ' service and stored on the patient as "Tandartsassistent".
                            CareProfessional_Specialty = "Tandartsassistent"
                    End Select

                    ' Trimmed before use, so a BIG number padded with spaces in the database is
                    ' sent without them.
                    CareProfessional_BigNumber = rsData("BIG_Number").ToString.Trim
                    ' KnmtNumber is always sent empty.
                    CareProfessional_KnmtNumber = ""
                    ' The operator AGB is the prefix plus code built in the query, trimmed once
                    ' more here.
                    CareProfessional_AgbCode = rsData("Operator_Agb").ToString.Trim
                    CareProfessional_Email = rsData("CareProfessional_Email").ToString.Trim
                    ' Asterisks are stripped as in the practice e-mail, so the comparison with
                    ' Practice_Email further down sees both addresses in the same form.
                    CareProfessional_Email = Replace(CareProfessional_Email, "*", "").Trim

                Loop

                ' The reader is closed on success here; the Finally below closes it again on every
                ' path.
                rsData.Close()

            Catch exError As OleDb.OleDbException

                ' Both exception types get the same text; the "<error>" prefix on the panel marks
                ' it as a failure rather than a progress message.
                Dim sErrorString As String = "Praktijk en behandelaar: de MeldaVik database kan niet worden geopend"

                lblStatusBarAccesstext.Content = sErrorString
                lblPatientgegevens.Content = "<error>" & sErrorString
                lblPatientgegevens.Visibility = System.Windows.Visibility.Visible
                lblClickFirst.Content = sErrorString

                sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

                ' The outer Finally resets the bar only outside list mode, so it is reset here
                ' explicitly for both modes.
                ProgressBar.Visibility = System.Windows.Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False

                MsgBox(sErrorString,
                       MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                       "MeldaVik")

                ' Marks the patient with "Geen database", as the first query's handler does,
                ' before returning Nothing.
                CurrentPatient.ActivationUrl = "Geen database"
                Return Nothing

            Catch exError As Exception

                Dim sErrorString As String = "Praktijk en behandelaar: de MeldaVik database kan niet worden geopend"

                lblStatusBarAccesstext.Content = sErrorString
                lblPatientgegevens.Content = "<error>" & sErrorString
                lblPatientgegevens.Visibility = System.Windows.Visibility.Visible
                lblClickFirst.Content = sErrorString

                sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

                ProgressBar.Visibility = System.Windows.Visibility.Hidden
                ProgressBar.Width = 0

                MsgBox(sErrorString,
                       MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                       "MeldaVik")

                CurrentPatient.ActivationUrl = "Geen database"
                Return Nothing

            Finally
                ' Runs after the Returns in the Catch blocks as well, so a reader left open by a
                ' failing row is closed before the method leaves.
                If rsData IsNot Nothing Then rsData.Close()
            End Try

            ' Each flag turns True only when the service has confirmed or created the practice or
            ' the care professional. Both must be True before CurrentPractice and
            ' CurrentBehandelaar are replaced.
            Dim bResult_Practice As Boolean = False
            Dim bResult_Behandelaar As Boolean = False

            ' Shared error text for the service steps. Empty means the current step succeeded; any
            ' text makes the step's check return early and is shown on the status bar and, in the
            ' single-patient view, in the patient panel.
            Dim sAPI_Call_WebResult As String = String.Empty

            lblStartUP.Content = "Verbinding maken met de website van drasatra | dental..."

            ' Sent as clientKey to access/Get, whose "Token" is then used for every later call
            ' in this method.
            Dim sClientKey As String = "CLIENT_KEY_PLACEHOLDER"
            ' Token for all later calls in this method. It stays empty if access/Get answers
            ' without a Token field.
            Dim sToken As String = String.Empty

            'Login - praktijk
            Try

                Dim varAskWebRequest As Net.HttpWebRequest

                lblStatusBarAccesstext.Content = "Verbinding maken met de website van drasatra | dental... verbinden..."

                ' WebRequest.Create returns an HttpWebRequest for http and https addresses. For
                ' any other scheme TryCast gives Nothing, the next line throws a
                ' NullReferenceException, and the generic Catch shows "Geen gegevens".
                varAskWebRequest = TryCast(WebRequest.Create(URL_RalveVio_Api & "/access/Get?clientKey=" & sClientKey), Net.HttpWebRequest)
                lblStatusBarAccesstext.Content = "Verbinding maken met de website van drasatra | dental... praktijk..."

                varAskWebRequest.Method = "Get"
                ' A GET request carries no body, so the content length is set to zero.
                varAskWebRequest.ContentLength = 0

                Dim sResult As String = String.Empty
                Dim sResponse_Content As String = String.Empty

                ' GetResponse throws WebException for 4xx and 5xx replies, so those reach the
                ' WebException Catch below. The StatusCode checks here only see other codes.
                Using varAskWebResult As Net.HttpWebResponse = TryCast(varAskWebRequest.GetResponse(), Net.HttpWebResponse)

                    ' Only status 200 reads the body. Any other status that does not throw keeps
                    ' its StatusDescription, which stops the method after this Using block.
                    If varAskWebResult.StatusCode = Net.HttpStatusCode.OK Then

                        Using reader As StreamReader = New StreamReader(varAskWebResult.GetResponseStream())
                            sResult = reader.ReadToEnd()
                        End Using

                        ' SelectToken returns Nothing when the reply has no Token field. The cast
                        ' then gives Nothing, which the string concatenations below treat as an
                        ' empty string.
                        sResponse_Content = CType(JObject.Parse(sResult).SelectToken("Token"), String)
                        sToken = sResponse_Content
                        ' The same token is kept as sTokenBerichtenOverzicht. It is sent when
                        ' a practice is created and stored on the patient as Token at the end.
                        sTokenBerichtenOverzicht = sResponse_Content

                        ' Only this exact AGB is replaced before the lookup. Practice_Agb
                        ' keeps the replacement for every later call and for CurrentPractice.
                        If Practice_Agb = "12999988" Then
                            Practice_Agb = "12000054"
                        End If

                        ' The AGB and the token are concatenated into the query string as they
                        ' stand.
                        varAskWebRequest = TryCast(WebRequest.Create(URL_RalveVio_Api & "/practice/Get?practiceAgb=" & Practice_Agb & "&token=" & sToken), Net.HttpWebRequest)

                        varAskWebRequest.Method = "Get"
                        varAskWebRequest.ContentLength = 0

                        Using varAskWebResult_Practice As Net.HttpWebResponse = TryCast(varAskWebRequest.GetResponse(), Net.HttpWebResponse)

                            If varAskWebResult_Practice.StatusCode = Net.HttpStatusCode.OK Then

                                Using reader As StreamReader = New StreamReader(varAskWebResult_Practice.GetResponseStream())
                                    ' sResult is reused: from here it holds the practice reply,
                                    ' not the access reply.
                                    sResult = reader.ReadToEnd()
                                End Using

                            Else

                                ' A non-200 practice reply keeps its status description as the
                                ' error text, which skips the Result handling below.
                                sAPI_Call_WebResult = varAskWebResult_Practice.StatusDescription

                            End If

                            ' An empty sAPI_Call_WebResult means the practice lookup answered
                            ' 200, and sResult now holds the practice/Get body rather than the
                            ' token reply.
                            If sAPI_Call_WebResult = "" Then

                                ' Result is the service's outcome code for the practice lookup;
                                ' "Practice.NotFound" is the only value that leads to
                                ' registration.
                                sResponse_Content = CType(JObject.Parse(sResult).SelectToken("Result"), String)

                                If sResponse_Content = "Practice.NotFound" Then

                                    ' The prompt names the practice and AGB and shows
                                    ' Practice_Email, because that address is the one the create
                                    ' call below sends for registration.
                                    Dim sMelding As String = String.Format("De praktijk '{0}' met AGB {1} is nog niet geregistreerd.", Practice_Name, Practice_Agb)
                                    sMelding &= Environment.NewLine
                                    sMelding &= Environment.NewLine
                                    sMelding &= "Het volgende e-mail adres wordt gebruikt voor registratie:"
                                    sMelding &= Environment.NewLine
                                    sMelding &= Environment.NewLine
                                    sMelding &= Practice_Email
                                    sMelding &= Environment.NewLine
                                    sMelding &= Environment.NewLine
                                    sMelding &= "Is dat akkoord?"

                                    ' An AGB already in the list reuses
                                    ' LastAnswer_Agb_NotAvailable. That holds the answer to
                                    ' whichever prompt was shown last, not an answer per AGB.
                                    ' The prompt is shown again whenever that stored answer is
                                    ' Cancel.
                                    Dim msgResult As MsgBoxResult = LastAnswer_Agb_NotAvailable
                                    ' bFound tells whether this AGB was already prompted for
                                    ' during the session.
                                    Dim bFound As Boolean = False

                                    Try
                                        ' Practice_Agb_NotAvailable is a window field, so AGBs
                                        ' collected here persist across calls, and every AGB
                                        ' already listed reuses the stored answer instead of
                                        ' prompting.
                                        For Each sAgb As String In Practice_Agb_NotAvailable
                                            If sAgb = Practice_Agb Then
                                                bFound = True
                                                Exit For
                                            End If
                                        Next
                                        If Not bFound Then
                                            ' Practice_Agb_NotAvailable always keeps one empty
                                            ' last slot: the new AGB goes into it, and the array
                                            ' then grows by one so the next AGB has a free slot
                                            ' again. If the array is Nothing, the loop throws
                                            ' and the Catch forces the prompt.
                                            Practice_Agb_NotAvailable(UBound(Practice_Agb_NotAvailable)) = Practice_Agb
                                            ReDim Preserve Practice_Agb_NotAvailable(UBound(Practice_Agb_NotAvailable) + 1)
                                            ' A new AGB always forces the prompt, whatever answer
                                            ' LastAnswer_Agb_NotAvailable holds.
                                            msgResult = MsgBoxResult.Cancel
                                        End If
                                    Catch ex As Exception
                                        msgResult = MsgBoxResult.Cancel
                                    End Try

                                    ' Worked example: AGB A is answered Yes, then a new AGB B is
                                    ' answered No. When A comes up again, bFound is True and
                                    ' msgResult takes the stored No, so A is skipped without any
                                    ' prompt.
                                    If msgResult = MsgBoxResult.Cancel Then
                                        ' No is the default button. A first No asks again with
                                        ' an extra confirmation line, and the second answer
                                        ' decides.
                                        msgResult = MsgBox(sMelding,
                                                           MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.MsgBoxSetForeground,
                                                           "MeldaVik")
                                        ' A first No is not final: the same text is shown again
                                        ' with the question whether this address may really be
                                        ' used, and the second answer is the one kept.
                                        If msgResult = MsgBoxResult.No Then
                                            sMelding &= Environment.NewLine
                                            sMelding &= Environment.NewLine
                                            sMelding &= "Is het zeker dat dit e-mail adres mag worden gebruikt?"
                                            msgResult = MsgBox(sMelding,
                                                               MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.MsgBoxSetForeground,
                                                               "MeldaVik")
                                        End If
                                        ' In list mode, a final No also tells the user that
                                        ' patients of this practice are left out of the list.
                                        If m_bOpenFromTabPoint AndAlso msgResult = MsgBoxResult.No Then
                                            sMelding = String.Format("Patiënten die behoren bij praktijk '{0}' met AGB {1} worden NIET in de lijst getoond.", Practice_Name, Practice_Agb)
                                            msgResult = MsgBox(sMelding,
                                                               MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                                                               "MeldaVik")
                                            ' The information box only offers OK, so the answer
                                            ' is set back to No for LastAnswer_Agb_NotAvailable
                                            ' and for the check below.
                                            msgResult = MsgBoxResult.No
                                        End If
                                    End If

                                    ' Stored whatever the answer, including one that was reused,
                                    ' so the next call for an already listed AGB takes this value.
                                    LastAnswer_Agb_NotAvailable = msgResult

                                    ' No stops here without registering the practice. Yes
                                    ' falls through to practice/create, which uses
                                    ' Practice_Email as the registration address.
                                    If msgResult = MsgBoxResult.No Then

                                        ' On refusal the single-patient labels go back to their
                                        ' neutral "niet bepaald" state, and lbl_URL names the
                                        ' unregistered practice.
                                        With lblAnamnese_Tekst
                                            .Content = "Laatste wijziging drasatra | dental:"
                                            .Visibility = Visibility.Visible
                                        End With

                                        With lblAnamnese_Value
                                            .Content = ""
                                            .FontSize = 12
                                            .FontWeight = FontWeights.Normal
                                            .Foreground = New SolidColorBrush(Colors.Black)
                                            .Visibility = Visibility.Visible
                                        End With

                                        lblAnamnese_Date.Content = "niet bepaald"

                                        With lblPatientgegevens
                                            .Content = ""
                                            .Visibility = Visibility.Visible
                                        End With

                                        With lbl_URL
                                            .Content = String.Format("De praktijk '{0}' met AGB {1} is niet geregistreerd bij drasatra | dental", Practice_Name, Practice_Agb)
                                            .Visibility = Visibility.Visible
                                        End With

                                        With btnSendMail
                                            .Visibility = Visibility.Visible
                                            ' Disabled because without a registered practice the
                                            ' service holds no patient record to invite.
                                            .IsEnabled = False
                                        End With

                                        lblStatusBarAccesstext.Content = "Verbinding maken met de website van drasatra | dental... verbinden... afgebroken"
                                        lblStartUP.Content = "Verbinding maken met de website van drasatra | dental... afgebroken"
                                        ' This Return leaves the outer Try, so its Finally still
                                        ' runs and replaces the "afgebroken" status text just set
                                        ' with "Gereed".
                                        Return Nothing

                                    End If

                                    ' The body is assembled as JSON text by concatenation. Every
                                    ' value except NumberOfPatients is placed between double
                                    ' quotes as it stands.
                                    Dim sJSON_RequestBody_Create_Practice As String = String.Empty

                                    sJSON_RequestBody_Create_Practice &= "{"
                                    sJSON_RequestBody_Create_Practice &= vbDblQuote & "PracticeAgb" & vbDblQuote & ":" & vbDblQuote & Practice_Agb & vbDblQuote & ","
                                    sJSON_RequestBody_Create_Practice &= vbDblQuote & "Name" & vbDblQuote & ":" & vbDblQuote & Practice_Name & vbDblQuote & ","
                                    sJSON_RequestBody_Create_Practice &= vbDblQuote & "Address" & vbDblQuote & ":" & vbDblQuote & Practice_Address & vbDblQuote & ","
                                    sJSON_RequestBody_Create_Practice &= vbDblQuote & "PostalCode" & vbDblQuote & ":" & vbDblQuote & Practice_PostalCode & vbDblQuote & ","
                                    sJSON_RequestBody_Create_Practice &= vbDblQuote & "City" & vbDblQuote & ":" & vbDblQuote & Practice_City & vbDblQuote & ","
                                    sJSON_RequestBody_Create_Practice &= vbDblQuote & "Email" & vbDblQuote & ":" & vbDblQuote & Practice_Email & vbDblQuote & ","
                                    ' NumberOfPatients is the only value sent as a JSON
                                    ' number; all others are quoted strings.
                                    sJSON_RequestBody_Create_Practice &= vbDblQuote & "NumberOfPatients" & vbDblQuote & ": " & lPractice_NumberOfPatients.ToString & ","
                                    ' sTokenBerichtenOverzicht holds the same token as sToken at
                                    ' this point.
                                    sJSON_RequestBody_Create_Practice &= vbDblQuote & "Token" & vbDblQuote & ":" & vbDblQuote & sTokenBerichtenOverzicht & vbDblQuote
                                    sJSON_RequestBody_Create_Practice &= "}"

                                    ' HttpClient resolves "practice/create" against
                                    ' BaseAddress using standard URI rules. When
                                    ' URL_RalveVio_Api has a path that does not end in "/",
                                    ' its last segment is replaced. The HttpWebRequest calls
                                    ' instead append "/..." to the same string.
                                    Dim varUri As New Uri(URL_RalveVio_Api)

                                    ' A new HttpClient is created for this single call and
                                    ' disposed when the Using block ends.
                                    Using varAskWebClient As New Net.Http.HttpClient

                                        varAskWebClient.BaseAddress = varUri
                                        ' The body is sent as UTF-8 with the application/json
                                        ' media type.
                                        Dim varContent As Net.Http.StringContent = New Net.Http.StringContent(sJSON_RequestBody_Create_Practice, Text.Encoding.UTF8, "application/json")

                                        ' Await resumes on the WPF dispatcher's synchronization
                                        ' context, so the message boxes and label updates after it
                                        ' still run on the UI thread.
                                        Using varAskWebClientResponse As Net.Http.HttpResponseMessage = Await varAskWebClient.PostAsync("practice/create", varContent)

                                            ' HttpClient does not throw on error statuses, so a
                                            ' non-200 reply is kept as ReasonPhrase and stops
                                            ' the method at the check after this block.
                                            If varAskWebClientResponse.StatusCode = Net.HttpStatusCode.OK Then

                                                ' The body is read only for a 200 reply; its Result
                                                ' decides whether registration succeeded.
                                                Dim sResponse As String = Await varAskWebClientResponse.Content.ReadAsStringAsync()
                                                sResponse_Content = CType(JObject.Parse(sResponse).SelectToken("Result"), String)

                                                If sResponse_Content = "OK" Then
                                                    ' Once registration is confirmed, the practice
                                                    ' counts as present for the rest of this call, and
                                                    ' the care professional step may run.
                                                    bResult_Practice = True
                                                    sMelding = "De praktijk is zojuist voorlopig geregistreerd." & Environment.NewLine & "Via e-mail wordt zo spoedig mogelijk een bevestiging verzonden naar " & Practice_Email & ", daarmee is de registratie afgehandeld en wordt deze vraag niet meer gesteld."
                                                    MsgBox(sMelding,
                                                           MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                                                           "MeldaVik")
                                                Else
                                                    ' Any Result other than "OK" is turned into readable
                                                    ' text by GetErrorDescription and prefixed with the
                                                    ' AGB, so the message names the practice.
                                                    sAPI_Call_WebResult = "AGB " & Practice_Agb & Environment.NewLine & Environment.NewLine & GetErrorDescription(sResponse_Content)
                                                End If
                                            Else
                                                ' A non-200 reply uses the HTTP reason phrase as the
                                                ' message, again prefixed with the AGB.
                                                sAPI_Call_WebResult = "AGB " & Practice_Agb & Environment.NewLine & Environment.NewLine & varAskWebClientResponse.ReasonPhrase
                                            End If

                                        End Using

                                    End Using

                                Else

                                    ' Any Result other than "Practice.NotFound" is taken as an
                                    ' existing practice.
                                    bResult_Practice = True

                                End If

                            End If

                        End Using

                    Else

                        ' A non-200 answer from access/Get stops the method through the check
                        ' below, before any practice lookup runs.
                        sAPI_Call_WebResult = varAskWebResult.StatusDescription

                    End If

                End Using

                ' Any text left in sAPI_Call_WebResult after the practice step stops the
                ' method. CurrentPractice and CurrentBehandelaar then keep their earlier
                ' values.
                If sAPI_Call_WebResult <> "" Then

                    ' The error goes to the status bar, where the outer Finally later replaces it
                    ' with "Gereed"; in the single-patient view lblPatientgegevens keeps it.
                    lblStatusBarAccesstext.Content = sAPI_Call_WebResult

                    ProgressBar.Visibility = System.Windows.Visibility.Hidden
                    ProgressBar.Width = 0
                    ProgressBar.IsIndeterminate = False

                    ' The patient is marked as not processed because the practice could not be
                    ' added, and EMail2Send is False so no invitation is queued for it.
                    CurrentPatient.StatusActivated = "n.v.t."
                    CurrentPatient.PatientStatus = "n.v.t."
                    CurrentPatient.PracticeAgb = Practice_Agb
                    CurrentPatient.AnamneseDatum_Drasatra = "-"
                    CurrentPatient.EMail_HasBeenSent = "Praktijk niet toegevoegd"
                    CurrentPatient.EMail_Type = "n.v.t."
                    CurrentPatient.EMail2Send = False

                    lblStartUP.Visibility = Visibility.Hidden

                    ' In list mode the patient is still added with these status texts, so the list
                    ' shows why it was not processed.
                    If m_bOpenFromTabPoint Then

                        CurrentPatienten.Add(CurrentPatient)

                        With lbl_InformatieDatum_Exists
                            .Content = String.Format("Praktijk '{0}' met AGB {1} niet gevonden", Practice_Name, Practice_Agb)
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_StatusPatient_Exists
                            .Content = CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_InformatieDatum_Exists
                            .Content = "Praktijk niet beschikbaar in drasatra | dental"
                            .Visibility = Visibility.Visible
                        End With

                        With datagridPatienten

                            ' Same rebinding as in the consent branch, so the new row appears in
                            ' the grid.
                            .ItemsSource = CurrentPatienten
                            .Items.Refresh()

                            If .Visibility = System.Windows.Visibility.Hidden Then .Visibility = System.Windows.Visibility.Visible

                        End With

                    Else 'Not m_bOpenFromTabPoint

                        With lblAnamnese_Tekst
                            .Content = "Laatste wijziging drasatra | dental:"
                            .Visibility = Visibility.Visible
                        End With

                        With lblAnamnese_Value
                            .Content = ""
                            .FontSize = 12
                            .FontWeight = FontWeights.Normal
                            .Foreground = New SolidColorBrush(Colors.Black)
                            .Visibility = Visibility.Visible
                        End With

                        lblAnamnese_Date.Content = "niet bepaald"

                        With lblPatientgegevens
                            ' The panel shows the service's own error text behind the "<error>"
                            ' prefix.
                            .Content = "<error>" & sAPI_Call_WebResult
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_URL
                            .Content = String.Format("Praktijk '{0}' met AGB {1} niet gevonden", Practice_Name, Practice_Agb)
                            .Visibility = Visibility.Visible
                        End With

                        With btnSendMail
                            .Visibility = Visibility.Visible
                            .IsEnabled = False          'moet vanuit VBA worden gedaan daarom hier niet aan, maar aan aan worden gezet
                        End With

                    End If
                    ' Returning here skips the care professional and patient steps; CurrentPatient
                    ' keeps the status texts set above.
                    Return Nothing

                End If

            Catch exError As WebException

                ' Network failures and HTTP error statuses from the GetResponse calls in this
                ' block end here. The patient's ActivationUrl then reads "Geen verbinding".
                Dim sErrorString As String = "Verbinding maken met de website van drasatra | dental...niet gelukt"
                ' The connection message goes to the patient panel and lblClickFirst; the status
                ' bar is left to the outer Finally.
                lblPatientgegevens.Content = "<error>" & sErrorString
                lblPatientgegevens.Visibility = System.Windows.Visibility.Visible
                lblClickFirst.Content = sErrorString

                sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

                ProgressBar.Visibility = System.Windows.Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False

                MsgBox(sErrorString,
                       MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                       "MeldaVik")

                ' "Geen verbinding" marks a service failure on the patient, as opposed to the
                ' "Geen database" used for the queries.
                CurrentPatient.ActivationUrl = "Geen verbinding"
                Return Nothing

            Catch exError As Exception

                ' Any other exception in the practice step lands here, for example a reply body
                ' that is not JSON, which makes JObject.Parse throw.
                Dim sErrorString As String = "Geen gegevens"
                lblPatientgegevens.Content = "<error>" & sErrorString
                lblClickFirst.Content = sErrorString

                sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

                ProgressBar.Visibility = System.Windows.Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False

                MsgBox(sErrorString,
                       MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                       "MeldaVik")

                CurrentPatient.ActivationUrl = "Geen verbinding"
                Return Nothing

            End Try

            ' Shown once the token and practice steps have passed.
            lblStartUP.Content = "Verbinding maken met de website van drasatra | dental...gereed"

            'Behandelaar
            '-----------
            Try

                Dim varAskWebRequest As Net.HttpWebRequest

                lblStatusBarAccesstext.Content = "Verbinding maken met de website van drasatra | dental... behandelaar..."

                ' An empty BIG number or AGB code is still sent, as an empty parameter.
                ' CareProfessional_Id is the Operator_ID of the last row read above.
                varAskWebRequest = TryCast(WebRequest.Create(URL_RalveVio_Api & "/careprofessional/get?practiceAgb=" & Practice_Agb & "&bigNumber=" & CareProfessional_BigNumber & "&AgbCode=" & CareProfessional_AgbCode & "&careprofessionalId=" & CareProfessional_Id & "&token=" & sToken), Net.HttpWebRequest)
                ' Unlike the access and practice requests, this one uses the upper-case method
                ' name.
                varAskWebRequest.Method = "GET"
                varAskWebRequest.ContentLength = 0

                Dim sResult As String = String.Empty

                'als email praktijk = email behandelaar dan is het een praktijkaccount
                If CareProfessional_Email = Practice_Email Then CareProfessional_Email = ""

                Dim varUri As New Uri(URL_RalveVio_Api)

                Using varAskWebResult As Net.HttpWebResponse = TryCast(varAskWebRequest.GetResponse(), Net.HttpWebResponse)

                    If varAskWebResult.StatusCode = Net.HttpStatusCode.OK Then

                        Using reader As StreamReader = New StreamReader(varAskWebResult.GetResponseStream())
                            sResult = reader.ReadToEnd()
                        End Using

                        ' Result decides among an existing care professional, one that must be
                        ' created, and an error.
                        Dim sCallResult As String = CType(JObject.Parse(sResult).SelectToken("Result"), String)

                        ' "OK" means the care professional exists, and
                        ' "CareProfessional.NotFound" leads to a create call. Any other Result
                        ' becomes the error text that stops the method.
                        If sCallResult = "OK" Then
                            ' An existing care professional is not updated; the values read from
                            ' the database are only sent when a new one is created.
                            bResult_Behandelaar = True

                        ElseIf sCallResult = "CareProfessional.NotFound" Then

                            Dim sJSON_RequestBody_Create_CareProfessional As String = String.Empty

                            sJSON_RequestBody_Create_CareProfessional &= "{"
                            ' The create body names the practice by the same Practice_Agb used in
                            ' the practice step.
                            sJSON_RequestBody_Create_CareProfessional &= vbDblQuote & "PracticeAgb" & vbDblQuote & ":" & vbDblQuote & Practice_Agb & vbDblQuote & ","
                            ' CareProfessionals is an array holding a single entry for this
                            ' operator.
                            sJSON_RequestBody_Create_CareProfessional &= vbDblQuote & "CareProfessionals" & vbDblQuote & ":"
                            sJSON_RequestBody_Create_CareProfessional &= "["
                            sJSON_RequestBody_Create_CareProfessional &= "{"
                            sJSON_RequestBody_Create_CareProfessional &= vbDblQuote & "CareProfessionalId" & vbDblQuote & ":" & vbDblQuote & CareProfessional_Id & vbDblQuote & ","
                            sJSON_RequestBody_Create_CareProfessional &= vbDblQuote & "Initials" & vbDblQuote & ":" & vbDblQuote & CareProfessional_Initials & vbDblQuote & ","
                            sJSON_RequestBody_Create_CareProfessional &= vbDblQuote & "LastName" & vbDblQuote & ":" & vbDblQuote & CareProfessional_LastName & vbDblQuote & ","
                            ' The specialty normalised in the loop above is what the service
                            ' receives.
                            sJSON_RequestBody_Create_CareProfessional &= vbDblQuote & "Specialty" & vbDblQuote & ":" & vbDblQuote & CareProfessional_Specialty & vbDblQuote & ","
                            sJSON_RequestBody_Create_CareProfessional &= vbDblQuote & "BigNumber" & vbDblQuote & ":" & vbDblQuote & CareProfessional_BigNumber & vbDblQuote & ","
                            ' KnmtNumber is always the empty string set in the loop.
                            sJSON_RequestBody_Create_CareProfessional &= vbDblQuote & "KnmtNumber" & vbDblQuote & ":" & vbDblQuote & CareProfessional_KnmtNumber & vbDblQuote & ","
                            sJSON_RequestBody_Create_CareProfessional &= vbDblQuote & "AgbCode" & vbDblQuote & ":" & vbDblQuote & CareProfessional_AgbCode & vbDblQuote & ","
                            sJSON_RequestBody_Create_CareProfessional &= vbDblQuote & "Email" & vbDblQuote & ":" & vbDblQuote & CareProfessional_Email & vbDblQuote
                            sJSON_RequestBody_Create_CareProfessional &= "}"
                            sJSON_RequestBody_Create_CareProfessional &= "],"
                            ' sToken is the same token the practice calls used.
                            sJSON_RequestBody_Create_CareProfessional &= vbDblQuote & "Token" & vbDblQuote & ":" & vbDblQuote & sToken & vbDblQuote
                            sJSON_RequestBody_Create_CareProfessional &= "}"

                            Using varAskWebClient As New Net.Http.HttpClient

                                varAskWebClient.BaseAddress = varUri
                                Dim varContent As Net.Http.StringContent = New Net.Http.StringContent(sJSON_RequestBody_Create_CareProfessional, Text.Encoding.UTF8, "application/json")

                                ' Another short-lived HttpClient, resolving
                                ' "careprofessional/create" against the same base address as the
                                ' practice create call.
                                Using varAskWebClientResponse As Net.Http.HttpResponseMessage = Await varAskWebClient.PostAsync("careprofessional/create", varContent)

                                    If varAskWebClientResponse.StatusCode = Net.HttpStatusCode.OK Then

                                        Dim sResponse As String = Await varAskWebClientResponse.Content.ReadAsStringAsync()
                                        sCallResult = CType(JObject.Parse(sResponse).SelectToken("Result"), String)

                                        If sCallResult = "OK" Then
                                            bResult_Behandelaar = True
                                        Else
                                            ' The error text is prefixed with "Behandelaar" and
                                            ' the BIG number, so the user can tell which care
                                            ' professional failed.
                                            sAPI_Call_WebResult = "Behandelaar " & CareProfessional_BigNumber & Environment.NewLine & Environment.NewLine & GetErrorDescription(sCallResult)
                                        End If
                                    Else
                                        sAPI_Call_WebResult = "Behandelaar " & CareProfessional_BigNumber & Environment.NewLine & Environment.NewLine & varAskWebClientResponse.ReasonPhrase
                                    End If

                                End Using

                            End Using
                        Else
                            ' Any Result other than "OK" or "CareProfessional.NotFound" goes
                            ' through GetErrorDescription and stops the method at the check below.
                            sAPI_Call_WebResult = GetErrorDescription(sCallResult)

                        End If

                    Else
                        sAPI_Call_WebResult = varAskWebResult.StatusDescription
                    End If

                End Using

                ' Same stop-on-error rule as after the practice step.
                If sAPI_Call_WebResult <> "" Then

                    lblStatusBarAccesstext.Content = sAPI_Call_WebResult

                    ProgressBar.Visibility = System.Windows.Visibility.Hidden
                    ProgressBar.Width = 0
                    ProgressBar.IsIndeterminate = False

                    CurrentPatient.StatusActivated = "n.v.t."
                    CurrentPatient.PatientStatus = "n.v.t."
                    CurrentPatient.PracticeAgb = Practice_Agb
                    CurrentPatient.AnamneseDatum_Drasatra = "-"
                    ' Marked "Behandelaar niet akkoord" with EMail2Send False, so no invitation is
                    ' queued for this patient.
                    CurrentPatient.EMail_HasBeenSent = "Behandelaar niet akkoord"
                    CurrentPatient.EMail_Type = "n.v.t."
                    CurrentPatient.EMail2Send = False

                    lblStartUP.Visibility = Visibility.Hidden

                    If m_bOpenFromTabPoint Then

                        CurrentPatienten.Add(CurrentPatient)

                        With lbl_InformatieDatum_Exists
                            .Content = String.Format("Behandelaar '{0}' met AGB {1} niet gevonden", CareProfessional_Initials & " " & CareProfessional_LastName, CareProfessional_BigNumber)
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_StatusPatient_Exists
                            .Content = CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_InformatieDatum_Exists
                            .Content = "Behandelaar niet beschikbaar in drasatra | dental"
                            .Visibility = Visibility.Visible
                        End With

                        With datagridPatienten

                            .ItemsSource = CurrentPatienten
                            .Items.Refresh()

                            If .Visibility = System.Windows.Visibility.Hidden Then .Visibility = System.Windows.Visibility.Visible

                        End With

                    Else 'Not m_bOpenFromTabPoint

                        With lblAnamnese_Tekst
                            .Content = "Laatste wijziging drasatra | dental:"
                            .Visibility = Visibility.Visible
                        End With

                        With lblAnamnese_Value
                            .Content = ""
                            .FontSize = 12
                            .FontWeight = FontWeights.Normal
                            .Foreground = New SolidColorBrush(Colors.Black)
                            .Visibility = Visibility.Visible
                        End With

                        ' Unlike the practice failure view, this one also makes lblAnamnese_Date
                        ' visible.
                        With lblAnamnese_Date
                            .Content = "niet bepaald"
                            .Visibility = Visibility.Visible
                        End With

                        With lblPatientgegevens
                            .Content = "<error>" & sAPI_Call_WebResult
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_URL
                            .Content = String.Format("Behandelaar '{0}' met AGB {1} niet gevonden", CareProfessional_Initials & " " & CareProfessional_LastName, CareProfessional_BigNumber)
                            .Visibility = Visibility.Visible
                        End With

                        With btnSendMail
                            .Visibility = Visibility.Visible
                            .IsEnabled = False          'moet vanuit VBA worden gedaan daarom hier niet aan, maar aan aan worden gezet
                        End With

                    End If
                    Return Nothing

                End If

            Catch exError As Exception

                ' Exceptions in the care professional step end here, for instance a reply that is
                ' not JSON.
                Dim sErrorString As String = "Fout bij verwerken van gegevens"

                lblPatientgegevens.Content = "<error>" & sErrorString

                ' The text depends on which registration had already succeeded before the
                ' exception.
                If bResult_Practice Then
                    ' Example: the practice was confirmed and the care professional reply could
                    ' not be parsed, so bResult_Practice is True and the text reads "Geen gegevens
                    ' van behandelaar".
                    sErrorString = "Geen gegevens van behandelaar"
                ElseIf bResult_Behandelaar Then
                    sErrorString = "Geen gegevens van praktijk"
                Else
                    sErrorString = "Geen gegevens van behandelaar en praktijk"
                End If

                lblPatientgegevens.Content = "<error>" & sErrorString

                If CurrentPatient IsNot Nothing Then
                    sErrorString &= Environment.NewLine & Environment.NewLine
                    sErrorString &= "bij patiënt:"
                    sErrorString &= Environment.NewLine & Environment.NewLine
                    ' Adds the patient's id, name and birth date so the dialog shows which patient
                    ' was being processed.
                    sErrorString &= CurrentPatient.Patient_ID.ToString & " - " & CurrentPatient.FirstName & " " & CurrentPatient.LastName & " - " & CurrentPatient.Birthdate
                End If

                If CurrentPractice IsNot Nothing Then
                    sErrorString &= Environment.NewLine & Environment.NewLine
                    sErrorString &= "bij praktijk:"
                    sErrorString &= Environment.NewLine & Environment.NewLine
                    sErrorString &= CurrentPractice.Name
                End If

                lblClickFirst.Content = sErrorString

                sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

                ProgressBar.Visibility = System.Windows.Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False

                MsgBox(sErrorString,
                       MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                       "MeldaVik")

                ' Marked like the other service failures with "Geen verbinding".
                CurrentPatient.ActivationUrl = "Geen verbinding"
                Return Nothing

            End Try

            ' CurrentToken, CurrentPractice and CurrentBehandelaar are replaced only when both
            ' the practice and the care professional are confirmed. The patient calls below
            ' read these shared fields, not the locals.
            If bResult_Practice And bResult_Behandelaar Then

                ' CurrentToken is what the patient calls below put into their query strings and
                ' bodies.
                CurrentToken = sToken

                ' CurrentPractice carries the practice mail settings too, but SendMail reads the
                ' copies stored on the patient at the end of this method.
                CurrentPractice = New Request.Praktijk With {
                    .PracticeAgb = Practice_Agb,
                    .Address = Practice_Address,
                    .City = Practice_City,
                    .Email = Practice_Email,
                    .E_Mail_SendPassword = Practice_E_Mail_SendPassword,
                    .E_Mail_SendUserName = Practice_E_Mail_SendUserName,
                    .E_Mail_SMTPServer = Practice_E_Mail_SMTPServer,
                    .E_Mail_SMTPServerPort = Practice_E_Mail_SMTPServerPort,
                    .Practice_UseSSL = Practice_UseSSL,
                    .Name = Practice_Name,
                    .PostalCode = Practice_PostalCode,
                    .NumberOfPatients = lPractice_NumberOfPatients
                }

                ' CurrentBehandelaar.PracticeAgb is the practice AGB, the value the message filter
                ' further down compares each message with.
                CurrentBehandelaar = New Request.Behandelaar With {
                    .PracticeAgb = Practice_Agb,
                    .BigNumber = CareProfessional_BigNumber,
                    .AgbCode = CareProfessional_AgbCode,
                    .CareProfessionalId = CareProfessional_Id,
                    .Email = CareProfessional_Email,
                    .Initials = CareProfessional_Initials,
                    .KnmtNumber = CareProfessional_KnmtNumber,
                    .LastName = CareProfessional_LastName,
                    .Specialty = CareProfessional_Specialty
                }

            Else

                Dim sMelding As String = String.Empty

                If bResult_Practice Then
                    sMelding = "Geen gegevens van behandelaar"
                ElseIf bResult_Behandelaar Then
                    sMelding = "Geen gegevens van praktijk"
                Else
                    sMelding = "Geen gegevens van behandelaar en praktijk"
                End If

                lblPatientgegevens.Content = "<error>" & sMelding

                If CurrentPatient IsNot Nothing Then
                    sMelding &= Environment.NewLine & Environment.NewLine
                    sMelding &= "bij patiënt:"
                    sMelding &= Environment.NewLine & Environment.NewLine
                    sMelding &= CurrentPatient.Patient_ID.ToString & " - " & CurrentPatient.FirstName & " " & CurrentPatient.LastName & " - " & CurrentPatient.Birthdate
                End If

                ' CurrentPractice may still belong to an earlier call, because it is replaced
                ' only after both registrations succeed.
                If CurrentPractice IsNot Nothing Then
                    sMelding &= Environment.NewLine & Environment.NewLine
                    sMelding &= "bij praktijk:"
                    sMelding &= Environment.NewLine & Environment.NewLine
                    sMelding &= CurrentPractice.Name
                End If

                sMelding &= Environment.NewLine & Environment.NewLine
                sMelding &= "Patiënt is niet opgenomen in bovenstaande lijst"

                lblStatusBarAccesstext.Content = "Verbinding maken met de website van drasatra | dental. " & sMelding

                ProgressBar.Visibility = System.Windows.Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False

                MsgBox(sMelding,
                       MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                       "MeldaVik")

                Return Nothing

            End If

            ' Starts False and is set only in the patient step below. The final block reads it to
            ' decide between filling CurrentPatient and marking the patient as unknown.
            Dim bError_Patient As Boolean = False
            ' Both URLs are read from the overview reply and copied to the patient only at the
            ' very end; until then they stay empty.
            Dim sActivationUrl As String = String.Empty
            Dim sReminderActivationUrl As String = String.Empty

            lblStartUP.Content = "Verbinding maken met de website van drasatra | dental... patiënt..."

            'Patiënt
            '-------
            Try

                Dim varAskWebRequest As Net.HttpWebRequest

                lblStatusBarAccesstext.Content = "Verbinding maken met de website van drasatra | dental... patiënt..."

                varAskWebRequest = Nothing

                ' With a hashed BSN the patient is addressed by it; otherwise it is addressed
                ' by the local PatientNr through the "/local" endpoints. The query string uses
                ' BsnHashedURL, while the JSON bodies use BsnHashed.
                If CurrentPatient.BsnHashed <> "" Then
                    ' The BSN family and the PatientNr family of endpoints are chosen by the same
                    ' test in the lookup, update, create, overview and close calls, so one patient
                    ' always goes through one family.
                    varAskWebRequest = TryCast(WebRequest.Create(URL_RalveVio_Api & "/patient/get?practiceAgb=" & CurrentPractice.PracticeAgb & "&hashedBsn=" & CurrentPatient.BsnHashedURL & "&token=" & CurrentToken), Net.HttpWebRequest)
                Else
                    ' PatientNr identifies the patient locally when no hashed BSN is known.
                    varAskWebRequest = TryCast(WebRequest.Create(URL_RalveVio_Api & "/patient/local/get?practiceAgb=" & CurrentPractice.PracticeAgb & "&patientnr=" & CurrentPatient.PatientNr & "&token=" & CurrentToken), Net.HttpWebRequest)
                End If

                varAskWebRequest.Method = "GET"
                varAskWebRequest.ContentLength = 0

                Dim sResult As String = String.Empty
                Dim sResponse_Content As String = String.Empty

                ' Base address for the HttpClient calls in this step; the lookup itself uses
                ' HttpWebRequest with the full URL.
                Dim varUri As New Uri(URL_RalveVio_Api)

                Using varAskWebResult As Net.HttpWebResponse = TryCast(varAskWebRequest.GetResponse(), Net.HttpWebResponse)

                    If varAskWebResult.StatusCode = Net.HttpStatusCode.OK Then

                        Using reader As StreamReader = New StreamReader(varAskWebResult.GetResponseStream())
                            sResult = reader.ReadToEnd()
                        End Using

                        ' Result decides between updating the patient, creating it, and reporting
                        ' an error.
                        sResponse_Content = CType(JObject.Parse(sResult).SelectToken("Result"), String)

                        If sResponse_Content = "OK" Then

                            ' bError_Patient True means the patient is known to the service,
                            ' or was just created or updated. The final block fills
                            ' CurrentPatient only when it is True.
                            bError_Patient = True

                            'bestaande gegevens bijwerken
                            Try

                                ' A failed update is only reported in a message box.
                                ' bError_Patient is already True, so the overview below still
                                ' runs.
                                Dim sJSON_RequestBody_Update_Patient As String = String.Empty

                                ' The update body carries the same fields as the create body
                                ' below, minus Height and Weight.
                                If CurrentPatient.BsnHashed <> "" Then
                                    sJSON_RequestBody_Update_Patient &= "{"
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "PracticeAgb" & vbDblQuote & ":" & vbDblQuote & CurrentPractice.PracticeAgb & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "BsnHashed" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.BsnHashed & vbDblQuote & ","
                                    ' Free-text fields pass through ReplaceQuotes before they are
                                    ' inserted; VekisCode, Gender, Birthdate and EMail are
                                    ' inserted as they are.
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Initials" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Initials) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "FirstName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.FirstName) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Particle" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Particle) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "LastName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.LastName) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "PartnerName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.PartnerName) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "VekisCode" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.VekisCode & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Address" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Address) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "PostalCode" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.PostalCode) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "City" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.City) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Country" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Country) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Gender" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.Gender & vbDblQuote & ","
                                    ' Birthdate is inserted as its string form.
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Birthdate" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.Birthdate & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Email" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.EMail & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Token" & vbDblQuote & ":" & vbDblQuote & CurrentToken & vbDblQuote
                                    sJSON_RequestBody_Update_Patient &= "}"

                                    Using varAskWebClient As New Net.Http.HttpClient
                                        varAskWebClient.BaseAddress = varUri
                                        Dim varContent As Net.Http.StringContent = New Net.Http.StringContent(sJSON_RequestBody_Update_Patient, Text.Encoding.UTF8, "application/json")
                                        ' Posted to patient/update; the PatientNr variant below
                                        ' goes to patient/local/update.
                                        Using varAskWebClientResponse As Net.Http.HttpResponseMessage = Await varAskWebClient.PostAsync("patient/update", varContent)
                                            If varAskWebClientResponse.StatusCode = Net.HttpStatusCode.OK Then
                                                Dim sResponse As String = Await varAskWebClientResponse.Content.ReadAsStringAsync()
                                                sResponse_Content = CType(JObject.Parse(sResponse).SelectToken("Result"), String)

                                                If sResponse_Content = "OK" Then
                                                    ' Already True from the lookup; an OK reply only
                                                    ' confirms it.
                                                    bError_Patient = True
                                                ElseIf sResponse_Content = "Customer.Duplicate" Then
                                                    ' A duplicate is shown to the user and then cleared,
                                                    ' so it does not stop the method, and the patient
                                                    ' counts as handled.
                                                    sAPI_Call_WebResult = GetErrorDescription(sResponse_Content)
                                                    MsgBox(sAPI_Call_WebResult,
                                                           MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                                                           "MeldaVik")
                                                    sAPI_Call_WebResult = ""
                                                    bError_Patient = True
                                                Else
                                                    ' Any other result keeps a text naming the patient,
                                                    ' which stops the method at the check after this
                                                    ' request.
                                                    sAPI_Call_WebResult = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]" & Environment.NewLine & Environment.NewLine & GetErrorDescription(sResponse_Content)
                                                End If
                                            Else
                                                ' A non-200 update reply keeps its reason phrase,
                                                ' prefixed with the patient's number, name and birth
                                                ' date.
                                                sAPI_Call_WebResult = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]" & Environment.NewLine & Environment.NewLine & varAskWebClientResponse.ReasonPhrase
                                            End If
                                        End Using
                                    End Using
                                Else

                                    ' Same fields as the BSN body, with PatientNr in place of
                                    ' BsnHashed.
                                    sJSON_RequestBody_Update_Patient &= "{"
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "PracticeAgb" & vbDblQuote & ":" & vbDblQuote & CurrentPractice.PracticeAgb & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "PatientNr" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.PatientNr & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Initials" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Initials) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "FirstName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.FirstName) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Particle" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Particle) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "LastName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.LastName) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "PartnerName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.PartnerName) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "VekisCode" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.VekisCode & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Address" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Address) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "PostalCode" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.PostalCode) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "City" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.City) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Country" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Country) & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Gender" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.Gender & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Birthdate" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.Birthdate & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Email" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.EMail & vbDblQuote & ","
                                    sJSON_RequestBody_Update_Patient &= vbDblQuote & "Token" & vbDblQuote & ":" & vbDblQuote & CurrentToken & vbDblQuote
                                    sJSON_RequestBody_Update_Patient &= "}"

                                    Using varAskWebClient As New Net.Http.HttpClient
                                        varAskWebClient.BaseAddress = varUri
                                        Dim varContent As Net.Http.StringContent = New Net.Http.StringContent(sJSON_RequestBody_Update_Patient, Text.Encoding.UTF8, "application/json")
                                        Using varAskWebClientResponse As Net.Http.HttpResponseMessage = Await varAskWebClient.PostAsync("patient/local/update", varContent)
                                            If varAskWebClientResponse.StatusCode = Net.HttpStatusCode.OK Then
                                                Dim sResponse As String = Await varAskWebClientResponse.Content.ReadAsStringAsync()
                                                sResponse_Content = CType(JObject.Parse(sResponse).SelectToken("Result"), String)

                                                If sResponse_Content = "OK" Then
                                                    bError_Patient = True
                                                ElseIf sResponse_Content = "Customer.Duplicate" Then
                                                    sAPI_Call_WebResult = GetErrorDescription(sResponse_Content)
                                                    MsgBox(sAPI_Call_WebResult,
                                                           MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                                                           "MeldaVik")
                                                    sAPI_Call_WebResult = ""
                                                    bError_Patient = True
                                                Else
                                                    sAPI_Call_WebResult = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]" & Environment.NewLine & Environment.NewLine & GetErrorDescription(sResponse_Content)
                                                End If
                                            Else
                                                sAPI_Call_WebResult = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]" & Environment.NewLine & Environment.NewLine & varAskWebClientResponse.ReasonPhrase
                                            End If
                                        End Using
                                    End Using

                                End If

                            Catch exError As Exception

                                ' The failure is reported in the panel, lblClickFirst and a dialog
                                ' only. There is no Return, so the check after the lookup still
                                ' runs.
                                Dim sErrorString As String = "Update van bestaande gegevens niet gelukt"
                                lblPatientgegevens.Content = "<error>" & sErrorString
                                lblClickFirst.Content = sErrorString

                                sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

                                ProgressBar.Visibility = System.Windows.Visibility.Hidden
                                ProgressBar.Width = 0
                                ProgressBar.IsIndeterminate = False

                                MsgBox(sErrorString,
                                       MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                                       "MeldaVik")

                            End Try

                        ElseIf sResponse_Content = "Customer.NotFound" Or sResponse_Content = "Patient.NotFound" Then
                            'Send Patient.Create

                            Dim sLengte As String = String.Empty
                            ' Both stay empty; they only fill the Height and Weight fields of the
                            ' create body.
                            Dim sGewicht As String = String.Empty

                            ' Both "Customer.NotFound" and "Patient.NotFound" lead to a create
                            ' call. Height and Weight are sent as empty strings.
                            Dim sJSON_RequestBody_Create_Patient As String = String.Empty

                            ' Creation uses the same BSN or PatientNr choice as the lookup.
                            If CurrentPatient.BsnHashed <> "" Then
                                sJSON_RequestBody_Create_Patient &= "{"
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "PracticeAgb" & vbDblQuote & ":" & vbDblQuote & CurrentPractice.PracticeAgb & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "BsnHashed" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.BsnHashed & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Initials" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Initials) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "FirstName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.FirstName) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Particle" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Particle) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "LastName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.LastName) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "PartnerName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.PartnerName) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "VekisCode" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.VekisCode & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Address" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Address) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "PostalCode" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.PostalCode) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "City" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.City) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Country" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Country) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Gender" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.Gender & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Birthdate" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.Birthdate & vbDblQuote & ","
                                ' Height and Weight are sent as empty strings.
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Height" & vbDblQuote & ":" & vbDblQuote & sLengte & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Email" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.EMail & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Weight" & vbDblQuote & ":" & vbDblQuote & sGewicht & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Email" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.EMail & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Token" & vbDblQuote & ":" & vbDblQuote & CurrentToken & vbDblQuote
                                sJSON_RequestBody_Create_Patient &= "}"

                                Using varAskWebClient As New Net.Http.HttpClient
                                    varAskWebClient.BaseAddress = varUri
                                    Dim varContent As Net.Http.StringContent = New Net.Http.StringContent(sJSON_RequestBody_Create_Patient, Text.Encoding.UTF8, "application/json")
                                    ' patient/create serves the BSN variant; patient/local/create
                                    ' is used below for the PatientNr variant.
                                    Using varAskWebClientResponse As Net.Http.HttpResponseMessage = Await varAskWebClient.PostAsync("patient/create", varContent)
                                        If varAskWebClientResponse.StatusCode = Net.HttpStatusCode.OK Then
                                            Dim sResponse As String = Await varAskWebClientResponse.Content.ReadAsStringAsync()
                                            sResponse_Content = CType(JObject.Parse(sResponse).SelectToken("Result"), String)

                                            If sResponse_Content = "OK" Then
                                                ' A created patient counts as handled, just like one
                                                ' that was found.
                                                bError_Patient = True
                                            ElseIf sResponse_Content = "Customer.Duplicate" Then
                                                sAPI_Call_WebResult = GetErrorDescription(sResponse_Content)
                                                MsgBox(sAPI_Call_WebResult,
                                                       MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                                                       "MeldaVik")
                                                sAPI_Call_WebResult = ""
                                                bError_Patient = True
                                            Else
                                                ' The failure text names the patient, so the dialog
                                                ' and labels identify which record could not be
                                                ' created.
                                                sAPI_Call_WebResult = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]" & Environment.NewLine & Environment.NewLine & GetErrorDescription(sResponse_Content)
                                            End If
                                        Else
                                            sAPI_Call_WebResult = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]" & Environment.NewLine & Environment.NewLine & varAskWebClientResponse.ReasonPhrase
                                        End If
                                    End Using
                                End Using
                            Else

                                sJSON_RequestBody_Create_Patient &= "{"
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "PracticeAgb" & vbDblQuote & ":" & vbDblQuote & CurrentPractice.PracticeAgb & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "PatientNr" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.PatientNr & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Initials" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Initials) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "FirstName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.FirstName) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Particle" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Particle) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "LastName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.LastName) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "PartnerName" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.PartnerName) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "VekisCode" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.VekisCode & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Address" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Address) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "PostalCode" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.PostalCode) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "City" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.City) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Country" & vbDblQuote & ":" & vbDblQuote & ReplaceQuotes(CurrentPatient.Country) & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Gender" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.Gender & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Birthdate" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.Birthdate & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Height" & vbDblQuote & ":" & vbDblQuote & sLengte & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Weight" & vbDblQuote & ":" & vbDblQuote & sGewicht & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Email" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.EMail & vbDblQuote & ","
                                sJSON_RequestBody_Create_Patient &= vbDblQuote & "Token" & vbDblQuote & ":" & vbDblQuote & CurrentToken & vbDblQuote
                                sJSON_RequestBody_Create_Patient &= "}"

                                Using varAskWebClient As New Net.Http.HttpClient
                                    varAskWebClient.BaseAddress = varUri
                                    Dim varContent As Net.Http.StringContent = New Net.Http.StringContent(sJSON_RequestBody_Create_Patient, Text.Encoding.UTF8, "application/json")
                                    ' The reply is handled the same way as in the BSN variant
                                    ' above.
                                    Using varAskWebClientResponse As Net.Http.HttpResponseMessage = Await varAskWebClient.PostAsync("patient/local/create", varContent)
                                        If varAskWebClientResponse.StatusCode = Net.HttpStatusCode.OK Then
                                            Dim sResponse As String = Await varAskWebClientResponse.Content.ReadAsStringAsync()
                                            sResponse_Content = CType(JObject.Parse(sResponse).SelectToken("Result"), String)

                                            If sResponse_Content = "OK" Then
                                                bError_Patient = True
                                            ElseIf sResponse_Content = "Customer.Duplicate" Then
                                                sAPI_Call_WebResult = GetErrorDescription(sResponse_Content)
                                                MsgBox(sAPI_Call_WebResult,
                                                       MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                                                       "MeldaVik")
                                                sAPI_Call_WebResult = ""
                                                bError_Patient = True

                                            Else
                                                sAPI_Call_WebResult = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]" & Environment.NewLine & Environment.NewLine & GetErrorDescription(sResponse_Content)
                                            End If
                                        Else
                                            sAPI_Call_WebResult = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]" & Environment.NewLine & Environment.NewLine & varAskWebClientResponse.ReasonPhrase
                                        End If

                                    End Using

                                End Using

                            End If
                        Else

                            ' Any other Result from patient/get stops the method at the check
                            ' below.
                            sAPI_Call_WebResult = GetErrorDescription(sResponse_Content)

                        End If

                    Else
                        ' A non-200 lookup reply keeps its status description and stops the method
                        ' below.
                        sAPI_Call_WebResult = varAskWebResult.StatusDescription
                    End If

                End Using

                ' Any text left here, from the lookup, the update or the create call, stops the
                ' method before the overview call.
                If sAPI_Call_WebResult <> "" Then

                    lblStatusBarAccesstext.Content = sAPI_Call_WebResult

                    ProgressBar.Visibility = System.Windows.Visibility.Hidden
                    ProgressBar.Width = 0
                    ProgressBar.IsIndeterminate = False

                    CurrentPatient.StatusActivated = "n.v.t."
                    CurrentPatient.PatientStatus = "n.v.t."
                    CurrentPatient.PracticeAgb = Practice_Agb
                    CurrentPatient.AnamneseDatum_Drasatra = "-"
                    ' Marked "Patiënt niet bekend" with EMail2Send False, the same marks the
                    ' overview failure uses further down.
                    CurrentPatient.EMail_HasBeenSent = "Patiënt niet bekend"
                    CurrentPatient.EMail_Type = "n.v.t."
                    CurrentPatient.EMail2Send = False

                    'patient niet bekend
                    If m_bOpenFromTabPoint Then

                        CurrentPatienten.Add(CurrentPatient)

                        With lbl_InformatieDatum_Exists
                            .Content = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]"
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_StatusPatient_Exists
                            .Content = CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_InformatieDatum_Exists
                            .Content = "Patiënt niet beschikbaar in drasatra | dental"
                            .Visibility = Visibility.Visible
                        End With

                        With datagridPatienten

                            .ItemsSource = CurrentPatienten
                            .Items.Refresh()

                            If .Visibility = System.Windows.Visibility.Hidden Then .Visibility = System.Windows.Visibility.Visible

                        End With

                    Else 'Not m_bOpenFromTabPoint

                        ' In the single-patient view the _Exists label is set as well, while
                        ' lbl_URL repeats the same patient description.
                        With lbl_InformatieDatum_Exists
                            .Content = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]"
                            .Visibility = Visibility.Visible
                        End With

                        With lblAnamnese_Tekst
                            .Content = "Laatste wijziging drasatra | dental:"
                            .Visibility = Visibility.Visible
                        End With

                        With lblAnamnese_Value
                            .Content = ""
                            .FontSize = 12
                            .FontWeight = FontWeights.Normal
                            .Foreground = New SolidColorBrush(Colors.Black)
                            .Visibility = Visibility.Visible
                        End With

                        lblAnamnese_Date.Content = "niet bepaald"

                        With lblPatientgegevens
                            .Content = "<error>" & sAPI_Call_WebResult
                            .Visibility = System.Windows.Visibility.Visible
                        End With

                        With lbl_URL
                            .Content = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]"
                            .Visibility = Visibility.Visible
                        End With

                        With btnSendMail
                            .Visibility = Visibility.Visible
                            .IsEnabled = False          'moet vanuit VBA worden gedaan daarom hier niet aan, maar aan aan worden gezet
                        End With

                    End If
                    Return Nothing

                End If

            Catch exError As Exception

                ' Exceptions from the patient step end here, including a reply that is not JSON
                ' and the WebException that GetResponse throws for an HTTP error status.
                Dim sErrorString As String = "Geen gegevens patiënt"

                lblPatientgegevens.Content = "<error>" & sErrorString
                lblClickFirst.Content = sErrorString

                sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

                ProgressBar.Visibility = System.Windows.Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False

                MsgBox(sErrorString,
                       MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                       "MeldaVik")

                CurrentPatient.ActivationUrl = "Geen verbinding"
                Return Nothing
            End Try

            lblStartUP.Content = "Verbinding maken met de website van drasatra | dental... patiënt... overzicht..."

            'Overzicht patiënt
            '-----------------
            Try

                lblStatusBarAccesstext.Content = "Verbinding maken met de website van drasatra | dental... patiënt... overzicht..."

                ' Base address for GetAsync below; the request string is relative to it.
                Dim varUri As New Uri(URL_RalveVio_Api)

                Dim sRequestUriString As String = String.Empty

                If CurrentPatient.BsnHashed <> "" Then
                    ' The query string carries BsnHashedURL, as in the lookup above.
                    sRequestUriString = "patient/getOverview?practiceAgb=" & CurrentPractice.PracticeAgb & "&HAShedBsn=" & CurrentPatient.BsnHashedURL & "&token=" & CurrentToken
                Else
                    sRequestUriString = "patient/local/getOverview?practiceAgb=" & CurrentPractice.PracticeAgb & "&patientnr=" & CurrentPatient.PatientNr & "&token=" & CurrentToken
                End If

                Using varAskWebClient As New Net.Http.HttpClient
                    varAskWebClient.BaseAddress = varUri
                    ' GetAsync sends the overview request; after the Await the rest of this block
                    ' runs on the UI thread again.
                    Using varAskWebClientResponse As Net.Http.HttpResponseMessage = Await varAskWebClient.GetAsync(sRequestUriString)
                        ' A non-200 reply does not throw here. Its ReasonPhrase is kept and
                        ' stops the method before the patient is closed.
                        If varAskWebClientResponse.StatusCode = Net.HttpStatusCode.OK Then

                            Dim sResponse As String = Await varAskWebClientResponse.Content.ReadAsStringAsync()

                            ' JObject.Parse runs again for each field read below, each time on the
                            ' full reply text.
                            Dim sResponse_Content As String = CType(JObject.Parse(sResponse).SelectToken("Result"), String)

                            If sResponse_Content = "OK" Then
                                Dim sCallResult_HasedBSN As String = CType(JObject.Parse(sResponse).SelectToken("HashedBSN"), String)

                                ' InformationDate is shown as the "Informatiedatum" on both the
                                ' single-patient and the list labels.
                                Dim sInformatieDatum As String = CType(JObject.Parse(sResponse).SelectToken("InformationDate"), String)

                                Try
                                    'EÉN datum(formaat) tonen
                                    Dim dDate As Date

                                    ' InformationDate is reformatted as a short date in the
                                    ' current culture when it parses; otherwise the service
                                    ' text is shown unchanged.
                                    If Date.TryParse(sInformatieDatum, dDate) Then
                                        ' A parseable service date is shown in the current
                                        ' culture's short date format; a text that does not parse
                                        ' is shown as received.
                                        sInformatieDatum = dDate.ToShortDateString
                                    End If

                                Catch ex_Date As Exception
                                End Try

                                lbl_InformatieDatum.Content = "Informatiedatum " & sInformatieDatum
                                lbl_InformatieDatum_Exists.Content = "Informatiedatum " & sInformatieDatum
                                ' Stored on the patient so the list shows the same text.
                                CurrentPatient.InformatieDatum = sInformatieDatum

                                Dim sPatientStatus As String = CType(JObject.Parse(sResponse).SelectToken("PatientStatus"), String)

                                ' Unknown status codes are shown as "Status " followed by the
                                ' raw code.
                                If sPatientStatus = "Patient.New" Then
                                    ' Only these three known codes get their own Dutch labels.
                                    sPatientStatus = "Nieuwe patiënt"
                                ElseIf sPatientStatus = "Patient.Inactive" Then
                                    sPatientStatus = "Patiënt inactief"
                                ElseIf sPatientStatus = "Patient.Active" Then
                                    sPatientStatus = "Patiënt actief"
                                Else
                                    sPatientStatus = "Status " & sPatientStatus
                                End If

                                lbl_StatusPatient.Content = sPatientStatus
                                ' The list label combines the status with the patient's initials
                                ' and name.
                                lbl_StatusPatient_Exists.Content = sPatientStatus & ": " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam
                                CurrentPatient.PatientStatus = sPatientStatus

                                ' ActivationUrl decides the label texts here and, at the end,
                                ' StatusActivated and the ActivationUrl that SendMail uses to
                                ' choose its template.
                                sActivationUrl = CType(JObject.Parse(sResponse).SelectToken("ActivationUrl"), String)

                                'Geen activatie URL beschikbaar: patient nooit geactiveerd
                                If Not sActivationUrl Is Nothing Then

                                    ' A non-empty URL means the account still needs
                                    ' activating, and an empty string means the patient is
                                    ' active.
                                    If sActivationUrl.Trim <> "" Then
                                        ' A non-empty URL is also what makes SendMail choose the
                                        ' activation template and subject.
                                        lbl_URL.Content = "Activatie URL beschikbaar"
                                        lbl_URL_Exists.Content = "Activatie URL beschikbaar"
                                        lblSendMail.Content = "E-mail verzoek activeren account"
                                        lblSendMail_Exists.Content = "E-mail verzoek activeren account"
                                        CurrentPatient.EMail_Type = "E-mail verzoek activeren account"
                                    Else
                                        lbl_URL.Content = "Patiënt actief"
                                        lbl_URL_Exists.Content = "Patiënt actief"
                                        lblSendMail.Content = "E-mail verzoek invullen vragenlijst"
                                        lblSendMail_Exists.Content = "E-mail verzoek invullen vragenlijst"
                                        ' An empty URL gets the questionnaire e-mail type,
                                        ' matching the template SendMail sends when ActivationUrl
                                        ' is empty.
                                        CurrentPatient.EMail_Type = "E-mail verzoek invullen vragenlijst"
                                    End If

                                Else

                                    ' A missing URL is turned into an empty string. The final
                                    ' StatusActivated therefore reads "Geactiveerd" for a
                                    ' missing URL just as for an empty one.
                                    sActivationUrl = String.Empty
                                    ' A missing URL clears the URL labels instead of showing
                                    ' "Patiënt actief".
                                    lbl_URL.Content = ""
                                    lbl_URL_Exists.Content = ""
                                    lblSendMail.Content = "E-mail verzoek invullen vragenlijst"
                                    lblSendMail_Exists.Content = "E-mail verzoek invullen vragenlijst"
                                    CurrentPatient.EMail_Type = "E-mail verzoek invullen vragenlijst"
                                End If

                                ' A missing ReminderUrl becomes an empty string.
                                sReminderActivationUrl = CType(JObject.Parse(sResponse).SelectToken("ReminderUrl"), String)
                                If sReminderActivationUrl Is Nothing Then
                                    sReminderActivationUrl = String.Empty
                                End If

                                ' Read as text. A missing AsaScore gives Nothing, and in the
                                ' single-patient view the Trim below then throws, which ends in
                                ' the overview Catch.
                                Dim sAsaScore As String = CType(JObject.Parse(sResponse).SelectToken("AsaScore"), String)
                                ' AnamneseDate drives much of the rest: whether the anamnesis grid
                                ' is filled, the date shown for the service triage, and the "niet
                                ' bepaald" texts for medication, MTI and allergies.
                                Dim sAnamneseDate As String = CType(JObject.Parse(sResponse).SelectToken("AnamneseDate"), String)

                                If Not sAnamneseDate Is Nothing Then

                                    ' An empty AnamneseDate means there is no validated
                                    ' anamnesis, and a missing one also clears the label text.
                                    ' Both leave sAnamneseDate empty, which the later steps
                                    ' treat as "niet bepaald".
                                    If sAnamneseDate = "" Then

                                        lblAnamnese_Tekst.Content = "Gevalideerde Asa score bij drasatra | dental:"

                                        ' "-" is the patient's anamnesis date when the service has
                                        ' none.
                                        CurrentPatient.AnamneseDatum_Drasatra = "-"

                                    Else

                                        Dim dateAsaDatum As Date

                                        Try

                                            ' Parsed with the current culture. A text that does
                                            ' not parse leaves the e-mail type and flag as they
                                            ' were, and the label below shows the service text
                                            ' unchanged.
                                            If Date.TryParse(sAnamneseDate, dateAsaDatum) Then

                                                ' From here on sAnamneseDate holds dd/MM/yyyy text;
                                                ' when parsing fails it keeps the service text.
                                                sAnamneseDate = Format(dateAsaDatum, "dd/MM/yyyy")

                                                ' The anamnesis is still valid while it is newer
                                                ' than Now minus DelayTimeInMonths months. DateDiff
                                                ' counts month boundaries, not whole months: with
                                                ' DelayTimeInMonths 12, an anamnesis from January
                                                ' and today in March give DateDiff 2 and "nog 10
                                                ' maanden geldig". The singular text is used only
                                                ' when exactly 1 month remains.
                                                If dateAsaDatum > DateAdd(DateInterval.Month, -DelayTimeInMonths, Now) Then
                                                    'anamnese nog geldig
                                                    If DelayTimeInMonths - DateDiff(DateInterval.Month, dateAsaDatum, Now) = 1 Then
                                                        ' Example: with DelayTimeInMonths 12 and an
                                                        ' anamnesis 11 month boundaries back, 12 - 11 gives
                                                        ' 1 and the singular "maand" text.
                                                        CurrentPatient.EMail_Type = "Anamnese nog " & (DelayTimeInMonths - DateDiff(DateInterval.Month, dateAsaDatum, Now)).ToString & " maand geldig"
                                                    Else
                                                        CurrentPatient.EMail_Type = "Anamnese nog " & (DelayTimeInMonths - DateDiff(DateInterval.Month, dateAsaDatum, Now)).ToString & " maanden geldig"
                                                    End If
                                                    ' No e-mail is needed while the anamnesis is still
                                                    ' valid.
                                                    CurrentPatient.EMail2Send = False
                                                Else
                                                    ' An anamnesis older than the cutoff asks for a new
                                                    ' one. EMail2Send keeps the value set from the
                                                    ' database dates above.
                                                    CurrentPatient.EMail_Type = "Nieuwe anamnese (meer dan " & DelayTimeInMonths.ToString & " maanden oud)"
                                                End If
                                            End If

                                        Catch ex_Date As Exception

                                        End Try

                                        ' Written after the Try, so even an unparsed date reaches
                                        ' the label and the patient record.
                                        lblAnamnese_Tekst.Content = "Gevalideerde Asa score bij drasatra | dental:"
                                        lblAnamnese_Date.Content = "op " & sAnamneseDate
                                        CurrentPatient.AnamneseDatum_Drasatra = sAnamneseDate

                                    End If

                                Else

                                    ' A missing AnamneseDate clears the caption, where an empty
                                    ' one sets it.
                                    lblAnamnese_Tekst.Content = ""
                                    sAnamneseDate = ""

                                    CurrentPatient.AnamneseDatum_Drasatra = "-"

                                End If

                                ' jInfoValue is reused for each nested array read below:
                                ' anamnesis, medicine, triage, allergy and messages.
                                Dim jInfoValue As JToken = Nothing

                                ' With m_bOpenFromTabPoint only the list labels are shown. The
                                ' Asa score, anamnesis grid, medication, triage, MTI,
                                ' allergies and messages below are handled only for the
                                ' single-patient view.
                                If m_bOpenFromTabPoint Then

                                    ' In list mode only these labels are made visible; the
                                    ' remaining overview fields are not processed for this
                                    ' patient.
                                    lbl_InformatieDatum_Exists.Visibility = Visibility.Visible
                                    lbl_StatusPatient_Exists.Visibility = Visibility.Visible
                                    lblSendMail_Exists.Visibility = Visibility.Visible
                                    lbl_URL_Exists.Visibility = Visibility.Visible
                                    lbl_StatusPatient_Exists.Visibility = Visibility.Visible

                                Else

                                    ' An empty score puts the value label back in its neutral
                                    ' state and shows "niet bepaald".
                                    If sAsaScore.Trim = "" Then
                                        lblAnamnese_Value.FontSize = 12
                                        lblAnamnese_Value.FontWeight = FontWeights.Normal
                                        lblAnamnese_Value.Foreground = New SolidColorBrush(Colors.Black)
                                        lblAnamnese_Tekst.Content = "Asa score drasatra | dental:"
                                        lblAnamnese_Value.Content = ""
                                        lblAnamnese_Date.Content = "niet bepaald"
                                    Else
                                        ' A non-empty score is shown larger and bold.
                                        lblAnamnese_Value.FontSize = 14
                                        lblAnamnese_Value.FontWeight = FontWeights.Bold
                                        If sAsaScore = "0" Then
                                            lblAnamnese_Value.Content = "-"
                                        Else
                                            lblAnamnese_Value.Content = sAsaScore
                                        End If
                                        ' Val reads the leading number, so 3 or higher is
                                        ' shown in red. Non-numeric text counts as 0, and "0"
                                        ' itself is shown as "-".
                                        If Val(sAsaScore) > 2 Then
                                            lblAnamnese_Value.Foreground = New SolidColorBrush(Colors.Red)
                                        Else
                                            lblAnamnese_Value.Foreground = New SolidColorBrush(Colors.Black)
                                        End If
                                    End If

                                    ' AnamneseInfo is only used when sAnamneseDate is set.
                                    jInfoValue = JObject.Parse(sResponse).SelectToken("AnamneseInfo")

                                    ' In check-date mode the window closes without showing
                                    ' anything when the service has no anamnesis date.
                                    ' m_bOpenForCheckDate is cleared only further down, so
                                    ' this path leaves it set.
                                    If m_bOpenForCheckDate = True AndAlso sAnamneseDate = "" Then
                                        ' Closing the window still returns through the outer
                                        ' Finally, which updates the status bar, colours and
                                        ' cursor afterwards.
                                        Close()
                                        Return Nothing

                                    Else

                                        ' Only an anamnesis with a date fills the grid and the
                                        ' matrices; without one the grid is emptied in the Else
                                        ' below.
                                        If sAnamneseDate <> "" Then
                                            'vorige anamnese is nog geldig
                                            Dim dateAsaAnamneseDatum As Date = CDate(sAnamneseDate)
                                            ' Today at midnight, the base for the pre-filled
                                            ' matrix stamps below.
                                            Dim dateToday As Date = CDate(Date.Today.ToShortDateString)

                                            Dim lAnamneseItem_List As List(Of Request.AnamneseItem)
                                            ' The grid items are collected here and sorted by
                                            ' QuestionId before they are bound.
                                            lAnamneseItem_List = New List(Of Request.AnamneseItem)()

                                            ' Two text lists, one with and one without treatments;
                                            ' they are stored on the patient after the loop.
                                            Dim sAnamneseLijstAsaScore_MetBehandelingen As String = String.Empty
                                            Dim sAnamneseLijstAsaScore_ZonderBehandelingen As String = String.Empty
                                            ' Passed to the matrix lookup for every question. When
                                            ' it is still 0 after that call, the question gets the
                                            ' seven-space prefix instead of a number.
                                            Dim iQuestionNr As Integer = 0

                                            ' Each array gets indices 0 to 239 (240 slots) and
                                            ' is reset on every call that reaches this point.
                                            ' GetOrdinalNumber must return a value in that
                                            ' range. Otherwise the assignment below throws, and
                                            ' the outer Catch reports that the overview failed.
                                            ReDim m_dateAnamnesisMatrix(239)

                                            ' These two arrays are filled at the index
                                            ' GetOrdinalNumber gives for each answer; slots no
                                            ' answer reaches keep their pre-filled or default
                                            ' value.
                                            ReDim m_dateAnamnesisMatrix_Drasatra(239)
                                            ReDim m_lAnamnesisMatrix_Drasatra(239)

                                            Try

                                                ' In check-date mode the window also closes when the
                                                ' local AnamneseDatum is on or after the service's
                                                ' date. A local value that is not a date, or a
                                                ' conversion error, keeps the window open.
                                                If IsDate(CurrentPatient.AnamneseDatum) Then
                                                    ' CDate uses the current culture, as does the
                                                    ' conversion of the service date above.
                                                    If CDate(CurrentPatient.AnamneseDatum) >= dateAsaAnamneseDatum Then
                                                        If m_bOpenForCheckDate = True Then
                                                            Close()
                                                            Return Nothing
                                                        End If
                                                    End If
                                                End If
                                            Catch exError As Exception
                                            End Try

                                            ' The maximized state is read before the window is
                                            ' made visible and reapplied afterwards, so a
                                            ' maximized window stays maximized.
                                            Dim bMaximized As Boolean = (WindowState = WindowState.Maximized)
                                            Visibility = Visibility.Visible
                                            If bMaximized Then
                                                WindowState = WindowState.Maximized
                                            Else
                                                WindowState = WindowState.Normal
                                            End If
                                            ' Activate brings the window to the front once it is
                                            ' visible.
                                            Activate()

                                            For iLoop As Integer = LBound(m_lAnamnesisMatrix_Drasatra) To UBound(m_lAnamnesisMatrix_Drasatra)
                                                ' Only entries whose hundred-thousands and
                                                ' ten-thousands digits are both non-zero are
                                                ' pre-filled; for 2130512 these digits are 1 and 3.
                                                ' Entries with either digit 0 keep the value set by
                                                ' the ReDim above. The loop runs over the bounds of
                                                ' m_lAnamnesisMatrix_Drasatra, so m_iAnamnesisMatrix
                                                ' must have at least 240 entries.
                                                If ((m_iAnamnesisMatrix(iLoop) Mod 1000000) \ 100000) > 0 AndAlso ((m_iAnamnesisMatrix(iLoop) Mod 100000) \ 10000) > 0 Then
                                                    ' Worked number: 2130512 gives 2 * 10000 for the
                                                    ' page, (12 - 3) * 100 for the column and 5 for the
                                                    ' row, 20905 in total, the same value a "Nee" answer
                                                    ' on page 2, row 5, column 12 stores below.
                                                    m_lAnamnesisMatrix_Drasatra(iLoop) = (m_iAnamnesisMatrix(iLoop) \ 1000000) * 10000 + ((m_iAnamnesisMatrix(iLoop) Mod 10000 Mod 100) - 3) * 100 + ((m_iAnamnesisMatrix(iLoop) Mod 10000) \ 100)
                                                    ' 0.9583333333333334 day is 23/24 of a day, so the
                                                    ' stamp is 23:00 today. The answers below use the
                                                    ' same 23-hour offset on the anamnesis date. They
                                                    ' replace these pre-filled values at whatever index
                                                    ' GetOrdinalNumber returns for each question the
                                                    ' service sends.
                                                    m_dateAnamnesisMatrix_Drasatra(iLoop) = dateToday.AddDays(0.9583333333333334)
                                                End If
                                            Next

                                            ' For Each evaluates the AnamneseInfo token once.
                                            ' Reassigning jInfoValue to each child inside the
                                            ' loop therefore does not change what is enumerated.
                                            ' Items are sorted by QuestionId after the loop, so
                                            ' the order in which the service sends them does not
                                            ' matter.
                                            For Each jValueChild As Object In jInfoValue

                                                ' Each child is parsed into its own object, from
                                                ' which Question, Answer and QuestionId are read.
                                                jInfoValue = JObject.Parse(jValueChild.ToString)

                                                ' Question, Answer and QuestionId are read as text;
                                                ' a missing field gives Nothing.
                                                Dim sQuestionDescription As String = CType(jInfoValue.SelectToken("Question"), String)
                                                Dim sAnswer As String = CType(jInfoValue.SelectToken("Answer"), String)
                                                Dim sQuestionId As String = CType(jInfoValue.SelectToken("QuestionId"), String)

                                                If sQuestionId Is Nothing Then
                                                    sQuestionId = "-"
                                                ElseIf sQuestionId.Trim = "" Then
                                                    sQuestionId = "-"
                                                End If

                                                ' Page, row and column stay 0 unless the matrix
                                                ' value below has non-zero lower digits.
                                                Dim iColumn As Integer = 0
                                                Dim iRow As Integer = 0
                                                Dim iPageNr As Integer = 0

                                                Dim lMatrix As Integer
                                                ' A missing QuestionId makes this integer conversion
                                                ' throw, which ends the whole overview step in the
                                                ' outer Catch.
                                                Dim iQuestionId As Integer = CType(jInfoValue.SelectToken("QuestionId"), Integer)
                                                ' The matrix lookup turns the question id into a
                                                ' packed page, row and column value, which is
                                                ' decoded below.
                                                lMatrix = GetMatrixMeldaVik(iQuestionId, iQuestionNr)

                                                ' Decodes lMatrix as page*1000000 + row*100 +
                                                ' column. Example: 2000512 gives page 2, row 5,
                                                ' column 12. A value whose lower six digits are all
                                                ' 0 leaves page, row and column at 0.
                                                If lMatrix Mod 1000000 > 0 Then
                                                    iColumn = lMatrix Mod 10000 Mod 100
                                                    iRow = (lMatrix Mod 10000) \ 100
                                                    iPageNr = lMatrix \ 1000000
                                                End If

                                                If iQuestionNr > 0 Then
                                                    ' Pads the number into a five-character prefix so
                                                    ' descriptions line up: 7 becomes "7.   " and 12
                                                    ' becomes "12.  ". Questions without a number get
                                                    ' seven spaces instead.
                                                    sQuestionDescription = (Format(iQuestionNr, "0") & ".    ").Substring(0, 5) & sQuestionDescription
                                                Else
                                                    sQuestionDescription = "       " & sQuestionDescription
                                                End If

                                                Dim sAsaScore_Item As String = String.Empty
                                                ' GetOrdinalNumber gives the slot of this question
                                                ' in the 240-entry arrays.
                                                Dim iOrdinalNumber As Integer = GetOrdinalNumber(iQuestionId)
                                                If sAnswer = "Ja" Then
                                                    ' The per-question AsaScore is read only for a "Ja"
                                                    ' answer.
                                                    sAsaScore_Item = CType(jInfoValue.SelectToken("AsaScore"), String)

                                                    ' An item AsaScore of "-1" is shown as "-" and
                                                    ' listed without treatments. Every other "Ja" answer
                                                    ' goes to the list with treatments, together with
                                                    ' all "Nee" answers.
                                                    If sAsaScore_Item = "-1" Then
                                                        sAsaScore_Item = "-"
                                                        sAnamneseLijstAsaScore_ZonderBehandelingen &= sQuestionDescription & " - " & sAnswer & Environment.NewLine
                                                    Else
                                                        sAnamneseLijstAsaScore_MetBehandelingen &= sQuestionDescription & " - " & sAnswer & Environment.NewLine
                                                    End If
                                                    ' Uses the same packing as the pre-fill loop,
                                                    ' page*10000 + column*100 + row, so 2000512 is
                                                    ' stored as 21205 for a "Ja" answer.
                                                    m_lAnamnesisMatrix_Drasatra(iOrdinalNumber) = (iPageNr * 10000) + (iColumn * 100) + iRow
                                                    m_dateAnamnesisMatrix_Drasatra(iOrdinalNumber) = dateAsaAnamneseDatum.AddDays(0.9583333333333334)

                                                ElseIf sAnswer = "Nee" Then
                                                    ' A "Nee" answer always shows "-" as its score.
                                                    sAsaScore_Item = "-"
                                                    ' A "Nee" answer is stored three columns lower than
                                                    ' the "Ja" position. For column 12 that is column 9,
                                                    ' which gives 20905 for the example above. The
                                                    ' shifted column is also what the grid item gets in
                                                    ' Kolom78.
                                                    iColumn -= 3
                                                    sAnamneseLijstAsaScore_MetBehandelingen &= sQuestionDescription & " - " & sAnswer & Environment.NewLine

                                                    m_lAnamnesisMatrix_Drasatra(iOrdinalNumber) = (iPageNr * 10000) + (iColumn * 100) + iRow
                                                    m_dateAnamnesisMatrix_Drasatra(iOrdinalNumber) = dateAsaAnamneseDatum.AddDays(0.9583333333333334)

                                                Else
                                                    ' Any answer other than the exact texts "Ja" and
                                                    ' "Nee", including a missing one, stores position 0.
                                                    ' Its date is still set, and the question goes to
                                                    ' the list without treatments.
                                                    iColumn = 0
                                                    iRow = 0
                                                    iPageNr = 0
                                                    sAsaScore_Item = "-"
                                                    sAnamneseLijstAsaScore_ZonderBehandelingen &= sQuestionDescription & " - " & sAnswer & Environment.NewLine
                                                    ' Position 0 means nothing is marked in the matrix
                                                    ' for this question.
                                                    m_lAnamnesisMatrix_Drasatra(iOrdinalNumber) = 0
                                                    m_dateAnamnesisMatrix_Drasatra(iOrdinalNumber) = dateAsaAnamneseDatum.AddDays(0.9583333333333334)

                                                End If

                                                ' These six question ids also copy the raw answer to
                                                ' the patient's PostIt fields.
                                                Select Case iQuestionId
                                                    Case 10101
                                                        CurrentPatient.PostIt_Klacht34 = sAnswer
                                                    Case 20101
                                                        CurrentPatient.PostIt_Complicatie35 = sAnswer
                                                    Case 20102
                                                        CurrentPatient.PostIt_Behandelaar36 = sAnswer
                                                    Case 20201
                                                        CurrentPatient.PostIt_Probleem37 = sAnswer
                                                    Case 20202
                                                        CurrentPatient.PostIt_Medicijn38 = sAnswer
                                                    Case 34401
                                                        CurrentPatient.PostIt_NietGevraagd39 = sAnswer
                                                End Select

                                                ' Page, column and row go into the grid item as they
                                                ' stand after the branches, so a "Nee" row shows a
                                                ' column three lower than a "Ja" row for the same
                                                ' question.
                                                lAnamneseItem_List.Add(New Request.AnamneseItem With {
                                                                       .Page = iPageNr,
                                                                       .Kolom78 = iColumn,
                                                                       .Row40 = iRow,
                                                                       .QuestionId = iQuestionId,
                                                                       .Question = sQuestionDescription,
                                                                       .Answer = sAnswer,
                                                                       .AsaScore = sAsaScore_Item
                                                                   })

                                            Next
                                            ' Both lists are stored on the patient as
                                            ' newline-separated text, one "question - answer" line
                                            ' per question.
                                            CurrentPatient.AnamneseLijstScore_Met = sAnamneseLijstAsaScore_MetBehandelingen
                                            CurrentPatient.AnamneseLijstScore_Zonder = sAnamneseLijstAsaScore_ZonderBehandelingen

                                            ' Sorting happens before binding, so the grid shows
                                            ' the questions in QuestionId order.
                                            lAnamneseItem_List.Sort(New Request.AnamneseItemComparer(Request.AnamneseItemComparer.CompareType.QuestionId))
                                            ' CurrentAnamneseItems is replaced by the new list,
                                            ' and the grid is bound to it below.
                                            CurrentAnamneseItems = lAnamneseItem_List

                                            With DataGridAnamnese

                                                ' Alternating row colour for readability; each grid
                                                ' below uses the same setting.
                                                .AlternatingRowBackground = Brushes.AliceBlue

                                                ' Items.Clear is only allowed while ItemsSource is
                                                ' Nothing, so the source is detached first and
                                                ' re-attached afterwards.
                                                .ItemsSource = Nothing
                                                .Items.Clear()
                                                .ItemsSource = CurrentAnamneseItems

                                                ' The grid must have at least three columns when
                                                ' this runs.
                                                .Columns(0).HeaderStyle = TryFindResource("DataGridHeaderCenter")
                                                .Columns(0).CellStyle = TryFindResource("DataGridCellCenter")
                                                .Columns(0).IsReadOnly = True

                                                .Columns(1).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                                                .Columns(1).CellStyle = TryFindResource("DataGridCellLeft")
                                                .Columns(1).IsReadOnly = True

                                                .Columns(2).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                                                .Columns(2).CellStyle = TryFindResource("DataGridCellLeft")
                                                .Columns(2).IsReadOnly = True

                                                ' Refresh, BringIntoView and UpdateLayout make the
                                                ' grid show the new items at once.
                                                .Items.Refresh()
                                                .BringIntoView()
                                                .UpdateLayout()

                                            End With

                                        Else

                                            'vorige anamnese is niet geldig
                                            With DataGridAnamnese
                                                ' With no anamnesis date the grid is unbound and
                                                ' emptied, so answers from an earlier patient do not
                                                ' stay visible.
                                                .ItemsSource = Nothing
                                                .Items.Clear()
                                            End With

                                        End If

                                    End If

                                    ' Cleared here whether or not an anamnesis date was found;
                                    ' only the early Close paths above skip it.
                                    m_bOpenForCheckDate = False

                                    ' Read as text; only the exact string "0" takes the branch
                                    ' below.
                                    Dim sNrOfMedicines = CType(JObject.Parse(sResponse).SelectToken("NrOfMedicines"), String)

                                    ' A count of "0" with no anamnesis date reads "Niet
                                    ' bepaald" rather than 0.
                                    If sNrOfMedicines = "0" Then
                                        ' Without an anamnesis date a count of 0 reads "Niet
                                        ' bepaald"; any other count is shown as received.
                                        If sAnamneseDate = "" Then
                                            lbl_Medicaties.Content = "Aantal medicaties: Niet bepaald"
                                        Else
                                            lbl_Medicaties.Content = "Aantal medicaties: " & sNrOfMedicines
                                        End If
                                    Else
                                        lbl_Medicaties.Content = "Aantal medicaties: " & sNrOfMedicines

                                    End If

                                    ' A reply without MedicineInfo leaves jInfoValue as Nothing,
                                    ' and the For Each below then throws, ending in the overview
                                    ' Catch.
                                    jInfoValue = JObject.Parse(sResponse).SelectToken("MedicineInfo")

                                    Dim lMedicijn_List As List(Of Request.Medicijn)

                                    lMedicijn_List = New List(Of Request.Medicijn)()

                                    For Each jValueChild As Object In jInfoValue

                                        jInfoValue = JObject.Parse(jValueChild.ToString)
                                        Dim sName As String = CType(jInfoValue.SelectToken("Name"), String)
                                        Dim sGenericName As String = CType(jInfoValue.SelectToken("GenericName"), String)
                                        Dim sDosage As String = CType(jInfoValue.SelectToken("Dosage"), String)

                                        ' Name, generic name and dosage are stored as received;
                                        ' missing fields stay Nothing.
                                        lMedicijn_List.Add(New Request.Medicijn With {
                                            .Name = sName,
                                            .GenericName = sGenericName,
                                            .Dosage = sDosage
                                        })

                                    Next
                                    ' CurrentMedicijn is replaced on every call that reaches this
                                    ' point, even when the new list is empty.
                                    CurrentMedicijn = lMedicijn_List

                                    With DataGridMedicijn
                                        .AlternatingRowBackground = Brushes.AliceBlue
                                        .ItemsSource = Nothing
                                        .Items.Clear()
                                        .ItemsSource = CurrentMedicijn

                                        .Columns(0).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                                        .Columns(0).CellStyle = TryFindResource("DataGridCellLeft")
                                        .Columns(0).IsReadOnly = True

                                        .Columns(1).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                                        .Columns(1).CellStyle = TryFindResource("DataGridCellLeft")
                                        .Columns(1).IsReadOnly = True

                                        .Columns(2).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                                        .Columns(2).CellStyle = TryFindResource("DataGridCellLeft")
                                        .Columns(2).IsReadOnly = True

                                        .Items.Refresh()
                                        .BringIntoView()
                                        .UpdateLayout()
                                    End With

                                    'Covid Triage
                                    '------------
                                    Dim lCovidResult_List As List(Of Request.CovidResult) = New List(Of Request.CovidResult)()
                                    ' Stays 0 unless the reply has Covid19Info with Questions; 0
                                    ' is shown as "niet bepaald".
                                    Dim iCovid_TriageGroup As Integer = 0
                                    ' This is the text for the service's triage, separate from
                                    ' the one built from the database at the top.
                                    Dim sContent As String = "Covid triage in drasatra | dental: "

                                    Dim sCovid_Value_Drasatra As String = String.Empty
                                    Dim sCovid_Date_Drasatra As String = String.Empty

                                    Try

                                        ' Covid19Info is optional; a missing or empty object skips
                                        ' the question list.
                                        jInfoValue = JObject.Parse(sResponse).SelectToken("Covid19Info")

                                        ' Any exception in the triage block is swallowed.
                                        ' CurrentCovidResult is assigned only when Questions
                                        ' is present, so otherwise it keeps whatever it held
                                        ' before.
                                        If Not jInfoValue Is Nothing AndAlso jInfoValue.HasValues Then

                                            If Not jInfoValue Is Nothing Then

                                                ' Parsing the token's text again gives an
                                                ' independent object for the lookups below.
                                                jInfoValue = JObject.Parse(jInfoValue.ToString)

                                                If jInfoValue.HasValues Then

                                                    Dim jCovidValue As JToken = Nothing
                                                    jCovidValue = jInfoValue.SelectToken("Questions")

                                                    If Not jCovidValue Is Nothing Then
                                                        ' TriageGroup is read only when Questions is
                                                        ' present; otherwise it stays 0 and is shown as
                                                        ' "niet bepaald".
                                                        iCovid_TriageGroup = CType(jInfoValue.SelectToken("TriageGroup"), Integer)
                                                    End If

                                                    ' Questions is selected again for the loop; it
                                                    ' yields the same token as above.
                                                    jCovidValue = jInfoValue.SelectToken("Questions")

                                                    If Not jCovidValue Is Nothing Then

                                                        For Each jValueChild As Object In jCovidValue

                                                            ' Each question is parsed into its own object.
                                                            ' Reassigning jCovidValue does not affect the loop,
                                                            ' whose collection was evaluated before the first
                                                            ' pass.
                                                            jCovidValue = JObject.Parse(jValueChild.ToString)

                                                            Dim sQuestion As String = CType(jCovidValue.SelectToken("Question"), String)
                                                            Dim sAnswer As String = CType(jCovidValue.SelectToken("Answer"), String)
                                                            Dim sId As String = CType(jCovidValue.SelectToken("Id"), String)
                                                            Dim iId_Major As Integer = 0
                                                            Dim iId_Minor As Integer = 0
                                                            ' Two trailing spaces are appended to the answer,
                                                            ' and to the question below, for spacing in the
                                                            ' grid.
                                                            sAnswer &= "  "

                                                            sQuestion &= "  "
                                                            ' True unless the Id has a dot followed by digits.
                                                            Dim bMajor As Boolean = True
                                                            Try

                                                                ' The minor part is the digits after a dot in the Id
                                                                ' text. "3.2" gives major 3 and minor 2 and is
                                                                ' indented as a sub-question; "3" gives major 3 and
                                                                ' minor 0. Floor of the decimal value keeps "3.10"
                                                                ' at major 3, while its minor part is 10.
                                                                Dim regexMinor As New Regex("(?<=[\.])[0-9]+")
                                                                ' Example: Id 3.2 gives Floor(3.2) = 3 as the major
                                                                ' part.
                                                                iId_Major = Math.Floor(CType(jCovidValue.SelectToken("Id"), Decimal))

                                                                If regexMinor.IsMatch(sId) Then
                                                                    ' The matched digits are converted to Integer, so
                                                                    ' "3.10" gives 10.
                                                                    iId_Minor = regexMinor.Match(sId).Value
                                                                    bMajor = False
                                                                    ' Sub-questions are indented with four spaces, main
                                                                    ' questions with one.
                                                                    sId = "    " & sId
                                                                Else
                                                                    sId = " " & sId
                                                                End If
                                                            Catch ex As Exception

                                                            End Try
                                                            If bMajor = False Then
                                                                ' Sub-question texts start with " - " to set them
                                                                ' apart in the grid.
                                                                sQuestion = " - " & sQuestion
                                                            End If
                                                            lCovidResult_List.Add(New Request.CovidResult With {
                                                                        .Question = sQuestion,
                                                                        .Answer = sAnswer,
                                                                        .Id_Major = iId_Major,
                                                                        .Id_Minor = iId_Minor,
                                                                        .Id = sId
                                                                    })
                                                        Next
                                                        ' Set only here; the grid below binds whatever
                                                        ' CurrentCovidResult holds at that moment.
                                                        CurrentCovidResult = lCovidResult_List
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception

                                    End Try

                                    With DataGridCovid
                                        .AlternatingRowBackground = Brushes.AliceBlue
                                        .ItemsSource = Nothing
                                        .Items.Clear()
                                        .ItemsSource = CurrentCovidResult

                                        .Columns(0).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                                        .Columns(0).CellStyle = TryFindResource("DataGridCellLeft")
                                        .Columns(0).IsReadOnly = True

                                        .Columns(1).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                                        .Columns(1).CellStyle = TryFindResource("DataGridCellLeft")
                                        .Columns(1).IsReadOnly = True

                                        .Columns(2).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                                        .Columns(2).CellStyle = TryFindResource("DataGridCellLeft")
                                        .Columns(2).IsReadOnly = True

                                        .Items.Refresh()
                                        ' The triage grid is made visible here, while the other
                                        ' grids are made visible together after the messages step.
                                        .Visibility = Visibility.Visible
                                        .BringIntoView()
                                        .UpdateLayout()
                                    End With

                                    ' The date label starts black; the expiry checks below may
                                    ' turn the value red or grey.
                                    lblCovid_Date_Drasatra.Foreground = New SolidColorBrush(Colors.Black)

                                    ' Group 0 stores 5822, 1 stores 5823, 2 stores 5824 and
                                    ' any other group stores 5825.
                                    If iCovid_TriageGroup = 0 Then

                                        ' The service triage group is stored as one of four
                                        ' TariffPrivate values in a window field; this method sets
                                        ' it but does not read it back.
                                        m_lCovid_Drasatra = TariffPrivate.Covid_Drasatra_geen

                                        lblCovid_Value_Drasatra.Foreground = New SolidColorBrush(Colors.Red)
                                        sCovid_Value_Drasatra = "niet bepaald"
                                        sCovid_Date_Drasatra = "Geen reguliere mondzorg uitvoeren"
                                        ' With no service triage, the caption is set to normal
                                        ' weight, replacing the bold set when no database triage
                                        ' was found.
                                        lblCovid_Tekst_Drasatra.FontWeight = FontWeights.Normal
                                    Else

                                        lblCovid_Value_Drasatra.Foreground = New SolidColorBrush(Colors.Black)
                                        ' The triage date shown is sAnamneseDate; no separate
                                        ' triage date is read from the reply.
                                        sCovid_Date_Drasatra = "op " & sAnamneseDate

                                        Dim bDateExpired As Boolean = False

                                        ' Without an anamnesis date the triage cannot expire,
                                        ' and the date text reads only "op ".
                                        If sAnamneseDate <> "" Then

                                            ' Same round trip through the current culture as the
                                            ' anamnesis date above.
                                            Dim dateTriage As Date = CDate(sAnamneseDate)
                                            Dim dateToday As Date = CDate(Date.Today.ToShortDateString)

                                            ' A triage dated before today is expired, unless
                                            ' m_dateCovid_Last is exactly today at 00:00. In
                                            ' that case the service value is shown in grey as
                                            ' the previous value and is not marked expired.
                                            If dateTriage < dateToday Then

                                                sCovid_Date_Drasatra &= " - Datum verlopen"

                                                ' m_dateCovid_Last comes from the database scan at
                                                ' the top. When it equals today at midnight, the
                                                ' database triage is today's, and the service value
                                                ' is treated as the previous one.
                                                If m_dateCovid_Last <> dateToday Then

                                                    sContent &= " [Herbevragen verplicht]"

                                                    ' This also turns the database triage value red,
                                                    ' overriding the colour set for it earlier.
                                                    lblCovid_Value_MeldaVik.Foreground = New SolidColorBrush(Colors.Red)
                                                    ' Both triage values turn red, so an expired service
                                                    ' triage also marks the database value.
                                                    lblCovid_Value_Drasatra.Foreground = New SolidColorBrush(Colors.Red)
                                                    bDateExpired = True
                                                Else

                                                    ' With a database triage dated today, the service
                                                    ' value is labelled as the previous value and shown
                                                    ' in grey.
                                                    sCovid_Date_Drasatra &= " - Triage in MeldaVik is geldig - vorige waarde"

                                                    lblCovid_Date_Drasatra.Foreground = New SolidColorBrush(Colors.DimGray)
                                                    lblCovid_Value_Drasatra.Foreground = New SolidColorBrush(Colors.DimGray)

                                                End If
                                            End If
                                        End If

                                        ' Groups 1 and 2 give A1 and A2; every other non-zero
                                        ' group gives B.
                                        If iCovid_TriageGroup = 1 Then

                                            m_lCovid_Drasatra = TariffPrivate.Covid_Drasatra_A1

                                            sCovid_Value_Drasatra = "A1"
                                            If bDateExpired = False Then
                                                sCovid_Date_Drasatra &= " - Reguliere mondzorg uitvoeren"
                                            Else
                                                sCovid_Date_Drasatra &= " - Behandeling niet toegestaan zonder triage"
                                            End If
                                        ElseIf iCovid_TriageGroup = 2 Then

                                            m_lCovid_Drasatra = TariffPrivate.Covid_Drasatra_A2

                                            sCovid_Value_Drasatra = "A2"
                                            If bDateExpired = False Then
                                                ' For an unexpired A2 the value turns red, which
                                                ' also replaces the grey set in the previous-value
                                                ' case above.
                                                lblCovid_Value_Drasatra.Foreground = New SolidColorBrush(Colors.Red)
                                                sCovid_Date_Drasatra &= " - Mondzorg is mogelijk na verdere anamnese en risico inschatting door mondzorgprofessional in samenspraak met de patiënt"
                                            Else
                                                sCovid_Date_Drasatra &= " - Behandeling niet toegestaan zonder triage"
                                            End If
                                        Else

                                            m_lCovid_Drasatra = TariffPrivate.Covid_Drasatra_B

                                            sCovid_Value_Drasatra = "B"
                                            If bDateExpired = False Then
                                                ' For an unexpired B the value turns red as well,
                                                ' again replacing any grey set above.
                                                lblCovid_Value_Drasatra.Foreground = New SolidColorBrush(Colors.Red)
                                                sCovid_Date_Drasatra &= " - Zorg zoveel mogelijk uitstellen"
                                            Else
                                                sCovid_Date_Drasatra &= " - Behandeling niet toegestaan zonder triage"
                                            End If
                                        End If
                                        ' Normal weight for every non-zero group.
                                        lblCovid_Tekst_Drasatra.FontWeight = FontWeights.Normal
                                    End If

                                    lblCovid_Tekst_Drasatra.Content = sContent
                                    lblCovid_Value_Drasatra.FontSize = 14
                                    lblCovid_Value_Drasatra.Content = sCovid_Value_Drasatra
                                    lblCovid_Date_Drasatra.Content = sCovid_Date_Drasatra

                                    'MTI berichten
                                    '-------------
                                    Dim sNrOfMTIMessages = CType(JObject.Parse(sResponse).SelectToken("NrOfMtiMessages"), String)

                                    ' "0" with no anamnesis date is stored on the patient as
                                    ' "-1", which separates "not determined" from zero
                                    ' messages.
                                    If sNrOfMTIMessages = "0" Then
                                        If sAnamneseDate = "" Then
                                            lbl_MTI.Content = "MTI berichten: Niet bepaald"
                                            ' Stored on the patient as "-1" to separate "not
                                            ' determined" from a real count of zero.
                                            sNrOfMTIMessages = "-1"
                                        Else
                                            lbl_MTI.Content = "MTI berichten:  " & sNrOfMTIMessages
                                        End If
                                    Else

                                        lbl_MTI.Content = "MTI berichten:  " & sNrOfMTIMessages
                                        CurrentPatient.MTI = sNrOfMTIMessages
                                    End If
                                    ' Assigned after the branches, so CurrentPatient.MTI always
                                    ' ends with the final text, "-1" included.
                                    CurrentPatient.MTI = sNrOfMTIMessages

                                    ' Read as text, so a JSON true arrives as "True".
                                    Dim sAllergie_Geen As String = CType(JObject.Parse(sResponse).SelectToken("AnesthesiaAllergy"), String)

                                    ' Only the exact text "False" means no anaesthesia
                                    ' allergy, and a JSON false converts to that text. Any
                                    ' other value, including a missing field, shows
                                    ' Allergie_Ja in red.
                                    If sAllergie_Geen = "False" Then
                                        If sAnamneseDate = "" Then
                                            ' Without an anamnesis date, "no allergy" is shown as
                                            ' not determined instead of as "Nee".
                                            lbl_Allergie.Content = Allergie_NietBepaald
                                        Else
                                            lbl_Allergie.Content = Allergie_Nee
                                        End If
                                        lbl_Allergie.Foreground = New SolidColorBrush(Colors.Black)
                                        lbl_Allergie.FontSize = 14
                                    Else
                                        lbl_Allergie.Content = Allergie_Ja
                                        lbl_Allergie.Foreground = New SolidColorBrush(Colors.Red)
                                        ' The allergy warning is shown larger, at 18 points, than
                                        ' the other values.
                                        lbl_Allergie.FontSize = 18
                                    End If

                                    ' A missing AllergyInfo makes the For Each below throw, as for
                                    ' MedicineInfo.
                                    jInfoValue = JObject.Parse(sResponse).SelectToken("AllergyInfo")

                                    Dim lAllergie_List As List(Of Request.Allergie)
                                    lAllergie_List = New List(Of Request.Allergie)()

                                    For Each jValueChild As Object In jInfoValue

                                        jInfoValue = JObject.Parse(jValueChild.ToString)

                                        Dim sName As String = CType(jInfoValue.SelectToken("Name"), String)

                                        lAllergie_List.Add(New Request.Allergie With {
                                            .Name = sName
                                        })
                                    Next
                                    ' CurrentAllergie is replaced even when the new list is empty.
                                    CurrentAllergie = lAllergie_List

                                    With DataGridAllergie
                                        .AlternatingRowBackground = Brushes.AliceBlue
                                        .ItemsSource = Nothing
                                        .Items.Clear()
                                        .ItemsSource = CurrentAllergie

                                        .Columns(0).HeaderStyle = TryFindResource("DataGridHeaderLeft")
                                        .Columns(0).CellStyle = TryFindResource("DataGridCellLeft")
                                        .Columns(0).IsReadOnly = True

                                        .Items.Refresh()
                                        .BringIntoView()
                                        .UpdateLayout()
                                    End With

                                    'Berichten
                                    '---------
                                    jInfoValue = JObject.Parse(sResponse).SelectToken("Messages")
                                    ' The combo box is rebuilt on every call; "Geen berichten" is
                                    ' added first so the list is never empty.
                                    comboBoxMessages.Items.Clear()
                                    comboBoxMessages.Items.Add("Geen berichten")
                                    ' The array grows by one slot with ReDim Preserve for each
                                    ' message kept.
                                    Dim aMessages_Behandelaar() As Object = Nothing
                                    Dim iArray As Integer = 0

                                    For Each jValueChild As Object In jInfoValue
                                        ' Messages equal to the care professional's
                                        ' PracticeAgb are left out. "Geen berichten" always
                                        ' stays as the first entry.
                                        If jValueChild.ToString.Trim <> CurrentBehandelaar.PracticeAgb.Trim Then
                                            ' iArray counts only the messages kept, so the array
                                            ' has no gaps.
                                            ReDim Preserve aMessages_Behandelaar(iArray)
                                            aMessages_Behandelaar(iArray) = jValueChild.ToString
                                            comboBoxMessages.Items.Add(aMessages_Behandelaar(iArray))
                                            iArray += 1
                                        End If
                                    Next

                                    ' Selects the last entry, which is "Geen berichten" when
                                    ' no message was added.
                                    comboBoxMessages.SelectedIndex = comboBoxMessages.Items.Count - 1

                                    ' The overview labels and grids are made visible only after
                                    ' all of them have been filled.
                                    lbl_Medicaties.Visibility = Visibility.Visible
                                    lbl_MTI.Visibility = Visibility.Visible
                                    lbl_Allergie.Visibility = Visibility.Visible

                                    lbl_InformatieDatum.Visibility = Visibility.Visible
                                    lbl_StatusPatient.Visibility = Visibility.Visible
                                    lblAnamnese_Tekst.Visibility = Visibility.Visible
                                    lblAnamnese_Date.Visibility = Visibility.Visible
                                    lblAnamnese_Value.Visibility = Visibility.Visible

                                    DataGridAnamnese.Visibility = Visibility.Visible
                                    DataGridMedicijn.Visibility = Visibility.Visible
                                    DataGridAllergie.Visibility = Visibility.Visible

                                    comboBoxMessages.Visibility = Visibility.Visible
                                    lblAsaCurrent_Tekst.Visibility = Visibility.Visible
                                    lblAsaCurrent_Value.Visibility = Visibility.Visible
                                    lblAsaCurrent_Date.Visibility = Visibility.Visible

                                    ' The send button is made visible here, while its IsEnabled is
                                    ' left as it was.
                                    btnSendMail.Visibility = Visibility.Visible
                                    lbl_URL.Visibility = Visibility.Visible

                                    'opslaan in ribbon
                                    If GetCurrentVersionMeldaVik() < 1245 Then

                                        ' Versions below 1245 cannot store the anamnesis,
                                        ' medication and allergy data. Saving is disabled and
                                        ' the user is warned, while the questionnaire data is
                                        ' still shown.
                                        RibbonApplicationMenuMenuItem_Save.IsEnabled = False
                                        ' Both save controls are disabled, so the user cannot
                                        ' start a save.
                                        RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.IsEnabled = False

                                        ' m_bIsSaved False goes with the disabled save controls
                                        ' for versions below 1245.
                                        m_bIsSaved = False
                                        RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.Label = SaveResult_NotSaved

                                        Dim sMelding As String = "Let OP:"
                                        sMelding = sMelding & Environment.NewLine & "De geïnstalleerde MeldaVik versie is " & CurrentVersionMeldaVik().ToString & "."
                                        sMelding = sMelding & Environment.NewLine & Environment.NewLine & "Voor deze drasatra | dental software is MeldaVik versie 1245 of hoger vereist."
                                        sMelding = sMelding & Environment.NewLine & Environment.NewLine & "De bevraging wordt WEL uitgevoerd, maar opslaan van de gegevens van anamnese, medicatie en allergie is NIET mogelijk."
                                        sMelding = sMelding & Environment.NewLine & Environment.NewLine & "Advies:"
                                        sMelding = sMelding & Environment.NewLine & "Ga zo snel mogelijk over op de laatste versie van MeldaVik."
                                        MsgBox(sMelding,
                                               MsgBoxStyle.Critical + MsgBoxStyle.MsgBoxSetForeground,
                                               "MeldaVik")
                                    Else
                                        ' Newer versions enable both save controls.
                                        RibbonApplicationMenuMenuItem_Save.IsEnabled = True
                                        RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.IsEnabled = True
                                        m_bIsSaved = True
                                        ' Both branches set the button label to
                                        ' SaveResult_NotSaved.
                                        RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.Label = SaveResult_NotSaved
                                    End If
                                    RibbonApplicationMenuMenuItem_Save.Visibility = Visibility.Visible

                                End If
                            Else
                                ' Any overview Result other than "OK" is converted by
                                ' GetErrorDescription and stops the method below.
                                sAPI_Call_WebResult = GetErrorDescription(sResponse_Content)
                            End If
                        Else
                            ' A non-200 overview reply keeps its reason phrase as the error text.
                            sAPI_Call_WebResult = varAskWebClientResponse.ReasonPhrase
                        End If
                    End Using

                End Using

                ' A service error in the overview marks the patient unknown and returns before
                ' the patient is closed.
                If Not sAPI_Call_WebResult = "" Then

                    lblStatusBarAccesstext.Content = sAPI_Call_WebResult

                    ProgressBar.Visibility = System.Windows.Visibility.Hidden
                    ProgressBar.Width = 0
                    ProgressBar.IsIndeterminate = False

                    CurrentPatient.StatusActivated = "n.v.t."
                    CurrentPatient.PatientStatus = "n.v.t."
                    CurrentPatient.PracticeAgb = Practice_Agb
                    CurrentPatient.AnamneseDatum_Drasatra = "-"
                    ' Same marks as after a failed patient step, with EMail2Send False.
                    CurrentPatient.EMail_HasBeenSent = "Patiënt niet bekend"
                    CurrentPatient.EMail_Type = "n.v.t."
                    CurrentPatient.EMail2Send = False

                    'patient niet bekend
                    If m_bOpenFromTabPoint Then

                        CurrentPatienten.Add(CurrentPatient)

                        With lbl_InformatieDatum_Exists
                            .Content = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]"
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_StatusPatient_Exists
                            .Content = CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam
                            .Visibility = Visibility.Visible
                        End With

                        With lbl_InformatieDatum_Exists
                            ' The list label reads "Patiëntgegevens niet beschikbaar" here, as
                            ' opposed to "Patiënt niet beschikbaar" after the patient step, which
                            ' tells the two failures apart.
                            .Content = "Patiëntgegevens niet beschikbaar in drasatra | dental"
                            .Visibility = Visibility.Visible
                        End With

                        With datagridPatienten

                            .ItemsSource = CurrentPatienten
                            .Items.Refresh()

                            If .Visibility = System.Windows.Visibility.Hidden Then .Visibility = System.Windows.Visibility.Visible

                        End With

                    Else 'Not m_bOpenFromTabPoint

                        ' Unlike the other failure views, the caption is emptied and the value
                        ' label itself carries "niet bekend".
                        lblAnamnese_Tekst.Content = ""

                        With lblAnamnese_Value

                            .Content = "Laatste wijziging drasatra | dental: niet bekend"
                            .FontSize = 12
                            .FontWeight = FontWeights.Normal
                            .Foreground = New SolidColorBrush(Colors.Black)
                            .Visibility = Visibility.Visible

                        End With

                        With lblPatientgegevens
                            .Content = "<error>" & sAPI_Call_WebResult
                            .Visibility = System.Windows.Visibility.Visible
                        End With

                        With lbl_URL
                            .Content = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]"
                            .Visibility = Visibility.Visible
                        End With

                        With btnSendMail
                            .Visibility = Visibility.Visible
                            .IsEnabled = False          'moet vanuit VBA worden gedaan daarom hier niet aan, maar aan aan worden gezet
                        End With

                    End If
                    Return Nothing

                End If

                'Patiënt afsluiten
                '-----------------
                Try

                    ' Closing the patient is best effort. Exceptions are ignored, and a
                    ' non-200 reply only sets sAPI_Call_WebResult, which is shown only when
                    ' bError_Patient is False.
                    Dim sJSON_RequestBody_Close_Patient As String = String.Empty

                    ' Closed by BSN or by PatientNr, matching the lookup.
                    If CurrentPatient.BsnHashed <> "" Then

                        sJSON_RequestBody_Close_Patient &= "{"
                        sJSON_RequestBody_Close_Patient &= vbDblQuote & "PracticeAgb" & vbDblQuote & ":" & vbDblQuote & CurrentPractice.PracticeAgb & vbDblQuote & ","
                        ' The close body uses the key "HashedBsn", while the create and update
                        ' bodies use "BsnHashed".
                        sJSON_RequestBody_Close_Patient &= vbDblQuote & "HashedBsn" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.BsnHashed & vbDblQuote & ","
                        sJSON_RequestBody_Close_Patient &= vbDblQuote & "Token" & vbDblQuote & ":" & vbDblQuote & CurrentToken & vbDblQuote
                        sJSON_RequestBody_Close_Patient &= "}"

                        Using varAskWebClient As New Net.Http.HttpClient
                            varAskWebClient.BaseAddress = varUri
                            Dim varContent As Net.Http.StringContent = New Net.Http.StringContent(sJSON_RequestBody_Close_Patient, Text.Encoding.UTF8, "application/json")
                            ' patient/close serves the BSN variant; patient/local/close serves the
                            ' PatientNr variant below.
                            Using varAskWebClientResponse As Net.Http.HttpResponseMessage = Await varAskWebClient.PostAsync("patient/close", varContent)
                                If varAskWebClientResponse.StatusCode <> Net.HttpStatusCode.OK Then
                                    sAPI_Call_WebResult = varAskWebClientResponse.ReasonPhrase
                                End If
                            End Using
                        End Using

                    Else

                        sJSON_RequestBody_Close_Patient &= "{"
                        sJSON_RequestBody_Close_Patient &= vbDblQuote & "PracticeAgb" & vbDblQuote & ":" & vbDblQuote & CurrentPractice.PracticeAgb & vbDblQuote & ","
                        sJSON_RequestBody_Close_Patient &= vbDblQuote & "PatientNr" & vbDblQuote & ":" & vbDblQuote & CurrentPatient.PatientNr & vbDblQuote & ","
                        sJSON_RequestBody_Close_Patient &= vbDblQuote & "Token" & vbDblQuote & ":" & vbDblQuote & CurrentToken & vbDblQuote
                        sJSON_RequestBody_Close_Patient &= "}"

                        Using varAskWebClient As New Net.Http.HttpClient
                            varAskWebClient.BaseAddress = varUri
                            Dim varContent As Net.Http.StringContent = New Net.Http.StringContent(sJSON_RequestBody_Close_Patient, Text.Encoding.UTF8, "application/json")
                            Using varAskWebClientResponse As Net.Http.HttpResponseMessage = Await varAskWebClient.PostAsync("patient/local/close", varContent)
                                If varAskWebClientResponse.StatusCode <> Net.HttpStatusCode.OK Then
                                    sAPI_Call_WebResult = varAskWebClientResponse.ReasonPhrase
                                End If
                            End Using
                        End Using

                    End If

                Catch exError As Exception

                End Try

            Catch exError As Exception

                ' Any exception in the overview or close step ends here, for example a missing
                ' MedicineInfo or AllergyInfo array or an ordinal number outside 0 to 239.
                Dim sErrorString As String = "Geen overzicht gegevens patiënt"

                lblPatientgegevens.Content = "<error>" & sErrorString
                lblClickFirst.Content = sErrorString

                sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

                ProgressBar.Visibility = System.Windows.Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False

                MsgBox(sErrorString,
                       MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                       "MeldaVik")

                ' Marked "Geen verbinding" like the other service failures.
                CurrentPatient.ActivationUrl = "Geen verbinding"
                Return Nothing
            End Try

            lblStartUP.Content = "Verbinding maken met de website van drasatra | dental... patiënt... overzicht... gereed"
            ' The start-up label is hidden once the overview is done.
            lblStartUP.Visibility = System.Windows.Visibility.Hidden

            ' True only when patient/get, create or update succeeded or reported a duplicate.
            ' Only then are the token, practice and care professional values copied to
            ' CurrentPatient.
            If bError_Patient = True Then

                With CurrentPatient
                    ' SendMail reads ActivationUrl and ReminderUrl from the patient to fill the
                    ' link placeholders in its templates.
                    .ActivationUrl = sActivationUrl
                    .ReminderUrl = sReminderActivationUrl
                    ' An empty activation URL, which includes a missing one, counts as
                    ' activated.
                    .StatusActivated = IIf(sActivationUrl = "", "Geactiveerd", "Niet geactiveerd")
                    ' The token is stored on the patient, where the list-mode check below requires
                    ' it to be non-blank.
                    .Token = sTokenBerichtenOverzicht
                    .PracticeAgb = Practice_Agb
                    ' iOperator_ID holds the Operator_ID of the last row read from the database,
                    ' or the argument when the query returned no rows.
                    .CareProfessional_ID = iOperator_ID
                    .CareProfessional_Initials = CareProfessional_Initials
                    .CareProfessional_LastName = CareProfessional_LastName
                    .CareProfessional_BigNumber = CareProfessional_BigNumber
                    .CareProfessional_AgbCode = CareProfessional_AgbCode
                    .CareProfessional_Specialty = CareProfessional_Specialty
                    ' These practice fields are the ones SendMail reads: name and e-mail for the
                    ' From and Sender lines, the SSL flag, and the SMTP server, port, user name
                    ' and password for the mail configuration.
                    .CurrentPractice_Name = Practice_Name
                    .CurrentPractice_Email = Practice_Email
                    .CurrentPractice_UseSSL = Practice_UseSSL
                    .CurrentPractice_E_Mail_SendPassword = Practice_E_Mail_SendPassword
                    .CurrentPractice_E_Mail_SendUserName = Practice_E_Mail_SendUserName
                    .CurrentPractice_E_Mail_SMTPServer = Practice_E_Mail_SMTPServer
                    ' The port is stored as text; SendMail treats a blank port as not set.
                    .CurrentPractice_E_Mail_SMTPServerPort = Practice_E_Mail_SMTPServerPort

                    If m_bOpenFromTabPoint Then
                        ' With m_bOpenFromTabPoint the patient joins the list only when a
                        ' token was obtained. A patient without e-mail is listed as "Patiënt
                        ' geen e-mail".
                        If .Token.Trim <> "" Then
                            ' A patient without e-mail is still added, but with "n.v.t." statuses
                            ' and EMail2Send False, so no invitation is sent.
                            If .EMail = "" Then
                                CurrentPatient.StatusActivated = "n.v.t."
                                CurrentPatient.PatientStatus = "n.v.t."
                                CurrentPatient.PracticeAgb = "n.v.t."
                                CurrentPatient.AnamneseDatum_Drasatra = "-"
                                CurrentPatient.EMail_HasBeenSent = "Patiënt geen e-mail"
                                CurrentPatient.EMail_Type = "n.v.t."
                                CurrentPatient.EMail2Send = False

                                With lbl_URL_Exists
                                    .Content = "Patiënt heeft niet geen e-mail"
                                    .Visibility = Visibility.Visible
                                End With

                                With lbl_InformatieDatum_Exists
                                    .Content = "Patiënt heeft niet geen e-mail"
                                    .Visibility = Visibility.Visible
                                End With

                                With lbl_StatusPatient_Exists
                                    .Content = CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam
                                    .Visibility = Visibility.Visible
                                End With

                            End If

                            ' Added once per call, after the e-mail check.
                            CurrentPatienten.Add(CurrentPatient)

                            With datagridPatienten

                                .ItemsSource = CurrentPatienten
                                .Items.Refresh()

                                If .Visibility = System.Windows.Visibility.Hidden Then .Visibility = System.Windows.Visibility.Visible

                            End With

                        End If
                    Else

                        ' In the single-patient view a missing e-mail clears EMail2Send and
                        ' disables the send button, while the overview stays on screen.
                        If .EMail = "" Then
                            CurrentPatient.EMail2Send = False

                            ' The Asa label text stays only when the shown Asa value is 1 to
                            ' 4. "-" and empty values read as 0 and clear it.
                            If Val(lblAnamnese_Value.Content) > 0 And Val(lblAnamnese_Value.Content) < 5 Then
                            Else
                                lblAnamnese_Tekst.Content = ""
                            End If

                            With lblPatientgegevens
                                ' The panel states the missing e-mail behind the usual "<error>"
                                ' prefix.
                                .Content = "<error>De patiënt heeft geen e-mail"
                                .Visibility = System.Windows.Visibility.Visible
                            End With

                            With btnSendMail
                                .Visibility = Visibility.Visible
                                .IsEnabled = False          'moet vanuit VBA worden gedaan daarom hier niet aan, maar aan aan worden gezet
                            End With

                        End If

                    End If
                End With
            Else
                lblStartUP.Content = "Verbinding maken met de website van drasatra | dental...gereed"

                lblStatusBarAccesstext.Content = sAPI_Call_WebResult

                ProgressBar.Visibility = System.Windows.Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False

                CurrentPatient.StatusActivated = "n.v.t."
                CurrentPatient.PatientStatus = "n.v.t."
                CurrentPatient.PracticeAgb = Practice_Agb
                CurrentPatient.AnamneseDatum_Drasatra = "-"
                CurrentPatient.EMail_HasBeenSent = "Patiënt niet bekend"
                CurrentPatient.EMail_Type = "n.v.t."
                CurrentPatient.EMail2Send = False

                'patient niet bekend
                If m_bOpenFromTabPoint Then

                    CurrentPatienten.Add(CurrentPatient)

                    With lbl_InformatieDatum_Exists
                        .Content = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]"
                        .Visibility = Visibility.Visible
                    End With

                    With lbl_StatusPatient_Exists
                        .Content = CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam
                        .Visibility = Visibility.Visible
                    End With

                    With lbl_InformatieDatum_Exists
                        .Content = "Patiënt niet beschikbaar in drasatra | dental"
                        .Visibility = Visibility.Visible
                    End With

                    With datagridPatienten

                        .ItemsSource = CurrentPatienten
                        .Items.Refresh()

                        If .Visibility = System.Windows.Visibility.Hidden Then .Visibility = System.Windows.Visibility.Visible

                    End With

                Else 'Not m_bOpenFromTabPoint

                    With lblAnamnese_Tekst
                        .Content = "Laatste wijziging drasatra | dental:"
                        .Visibility = Visibility.Visible
                    End With

                    With lblAnamnese_Value
                        .Content = ""
                        .FontSize = 12
                        .FontWeight = FontWeights.Normal
                        .Foreground = New SolidColorBrush(Colors.Black)
                        .Visibility = Visibility.Visible
                    End With

                    lblAnamnese_Date.Content = "niet bepaald"

                    With lblPatientgegevens
                        .Content = "<error>Patiënt niet gevonden"
                        .Visibility = System.Windows.Visibility.Visible
                    End With

                    With lbl_URL
                        .Content = "Patiënt " & CurrentPatient.PatientNr & " " & CurrentPatient.Initials & " " & CurrentPatient.Aanschrijfnaam & " [" & CurrentPatient.Birthdate & "]"
                        .Visibility = Visibility.Visible
                    End With

                    With btnSendMail
                        .Visibility = Visibility.Visible
                        .IsEnabled = False          'moet vanuit VBA worden gedaan daarom hier niet aan, maar aan aan worden gezet
                    End With

                End If
                Return Nothing
            End If

        Catch exError As OleDb.OleDbException

            ' The outer catches handle exceptions not caught by the inner blocks, with the same
            ' label and dialog pattern and the "Geen verbinding" mark.
            Dim sErrorString As String = "Patiëntgegevens opvragen... niet geslaagd"

            lblStatusBarAccesstext.Content = sErrorString
            lblClickFirst.Content = sErrorString
            lblPatientgegevens.Content = "<error>" & sErrorString

            sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

            ProgressBar.Visibility = System.Windows.Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False

            MsgBox(sErrorString,
                   MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                   "MeldaVik")

            CurrentPatient.ActivationUrl = "Geen verbinding"
            Return Nothing

        Catch exError As Exception

            Dim sErrorString As String = "Patiëntgegevens opvragen... niet geslaagd"

            lblStatusBarAccesstext.Content = sErrorString
            lblClickFirst.Content = sErrorString
            lblPatientgegevens.Content = "<error>" & sErrorString

            sErrorString = sErrorString & "." & Environment.NewLine & Environment.NewLine & exError.Message

            ProgressBar.Visibility = System.Windows.Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False

            MsgBox(sErrorString,
                   MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground,
                   "MeldaVik")

            CurrentPatient.ActivationUrl = "Geen verbinding"
            Return Nothing

        Finally

            ' The reset uses the same condition under which the progress bar was started at
            ' the top.
            If Not m_bOpenFromTabPoint Then
                ' Only in single-patient mode; in list mode the bar is not touched here.
                ProgressBar.Visibility = System.Windows.Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False
            End If

            ' Finally runs on every Return after the first database block. The status bar
            ' therefore always ends on "Gereed", replacing any error text a Catch wrote there;
            ' the message box and lblPatientgegevens still carry the error.
            lblStatusBarAccesstext.Content = "Gereed"
            ' The patient panel and the status bar are set back to black text.
            lblPatientgegevens.Foreground = New SolidColorBrush(Colors.Black)
            lblStatusBarAccesstext.Foreground = New SolidColorBrush(Colors.Black)
            ' Sets an application-wide override to the arrow cursor, which stays in force after
            ' this method returns.
            Mouse.OverrideCursor = Cursors.Arrow

        End Try

        ' Reached only when every step succeeded. Like every other path, it returns Nothing.
        Return Nothing

    End Function

End Class
