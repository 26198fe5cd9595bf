Imports System.Data.OleDb
Imports System.Net
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports Microsoft.Web.WebView2.Wpf
Imports Microsoft.Web.WebView2.Core
Imports QuareTix.Request

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' Loads patient rows from the shared OleDb connection and shows them either as one patient's
    ''' detail view or, when m_bOpenFromTabPoint is set, as rows in datagridPatienten. It hides
    ''' every patient control, opens con (retrying on SQL Server), counts active patients, reloads
    ''' CurrentTarieven from TariffPrivate, and then reads the Patient rows selected by strWhere.
    ''' For each row it builds a new CurrentPatient with normalised name, number and phone fields,
    ''' then awaits Show_Patient. Because this is an Async Sub, the caller gets control back at the
    ''' first Await and the rest runs later on the UI thread. Every failure shows a message box and
    ''' leaves early, and the Finally blocks always reset the progress bar, cursor and status
    ''' colours.
    ''' </summary>
    Friend Async Sub Show_Patients(bNextInstance As Boolean, strWhere As String, iOperator_ID As Integer)

        ' verbergen labels
        GridWebsite_Patient.Visibility = Visibility.Hidden
        ' Every patient control starts hidden so that a failed or empty load shows nothing left
        ' over from a previous patient. The later steps make visible only the controls they fill.
        Grid_ShowPatient_Single.Visibility = Visibility.Hidden

        ' verbergen labels of patient
        lblAsaCurrent_Tekst.Visibility = Visibility.Hidden
        lblAsaCurrent_Date.Visibility = Visibility.Hidden
        lblAsaCurrent_Value.Visibility = Visibility.Hidden
        lblAnamnese_Value.Visibility = Visibility.Hidden
        lbl_StatusPatient_Exists.Visibility = Visibility.Hidden
        lbl_InformatieDatum_Exists.Visibility = Visibility.Hidden
        lbl_URL_Exists.Visibility = Visibility.Hidden
        lblSendMail_Exists.Visibility = Visibility.Hidden

        'verbergen table 
        Tab_ShowPatient_Single.Visibility = Visibility.Hidden
        Tab_Website_Patient.Visibility = Visibility.Hidden

        'verbergen labels of patient
        lbl_Medicaties.Visibility = Visibility.Hidden
        lbl_MTI.Visibility = Visibility.Hidden
        lbl_Allergie.Visibility = Visibility.Hidden
        lbl_InformatieDatum.Visibility = Visibility.Hidden
        lbl_StatusPatient.Visibility = Visibility.Hidden
        lblAnamnese_Tekst.Visibility = Visibility.Hidden
        lblAnamnese_Date.Visibility = Visibility.Hidden
        lbl_URL.Visibility = Visibility.Hidden

        ' verbergen buttons
        lblAnamnese_Value.Visibility = Visibility.Hidden
        btnSendMail.Visibility = Visibility.Hidden

        'verbergen gridviews of patient
        DataGridAnamnese.Visibility = Visibility.Hidden
        DataGridCovid.Visibility = Visibility.Hidden
        DataGridAllergie.Visibility = Visibility.Hidden
        DataGridMedicijn.Visibility = Visibility.Hidden

        'verbergen messagebox
        comboBoxMessages.Visibility = Visibility.Hidden

        ' These locals hold the fields of the row being read and feed the Patient object built in
        ' the loop. strPatientADDR_Length and strPatientADDR_Weight are never assigned, so Height
        ' and Weight on every built patient are empty strings.
        Dim iPatient_ID As Integer = 0
        Dim strPatientADDR_BirthDate As String = String.Empty
        Dim strPatientADDR_Gender As String = String.Empty
        Dim strPatientADDR_GenderLetter As String = String.Empty
        Dim strPatientADDR_Weight As String = String.Empty
        Dim strPatientADDR_Length As String = String.Empty
        Dim strPatientADDR_VNummer As String = String.Empty
        Dim strPatientADDR_NameSur As String = String.Empty
        Dim strPatientADDR_Country As String = String.Empty
        Dim strPatientADDR_EMail As String = String.Empty
        Dim strPatientADDR_PhoneNumber As String = String.Empty
        Dim strPatientADDR_GSM As String = String.Empty
        Dim strPatientADDR_Card_Number As String = String.Empty
        Dim strPatientADDR_AMP_Number As String = String.Empty
        Dim strASA_ID_DB As String = String.Empty
        Dim strPatientADDR_LastName As String = String.Empty
        Dim strMedicalInfo As String = String.Empty
        Dim strDetailsAnamnesisMedical As String = String.Empty
        Dim strDetailsAnamnesisSocial As String = String.Empty
        Dim strPatientADDR_NameInitials As String = String.Empty
        Dim strPatientADDR_NameFirst As String = String.Empty
        Dim strPatientADDR_Particle As String = String.Empty
        Dim strPatientADDR_PartnerName As String = String.Empty
        Dim strPatientADDR_PartnerParticle As String = String.Empty
        Dim strPatientADDR_LastNameOrder As String = String.Empty
        Dim strPatientADDR_Street As String = String.Empty
        Dim strPatientADDR_PostalCode As String = String.Empty
        Dim strPatientADDR_Place As String = String.Empty
        Dim mActivationUrl As String = String.Empty
        Dim mReminderUrl As String = String.Empty
        Dim strLastModified_AnamnesisMedical_db As String = String.Empty
        ' Starts True, but the loop always sets it again from the number read in each row before
        ' it is used.
        Dim blnPatient_HasBSN As Boolean = True
        Dim strBSN_db As String = String.Empty
        Dim strBSN_URLEncoded As String = String.Empty
        ' Once a row reports a lost connection, blnNoDatabase stays True for the rest of the call.
        ' Later rows then skip Show_Patient, and both display branches show the connection
        ' message. blnGotNoConnectyData picks which of the two messages is shown.
        Dim blnNoDatabase As Boolean = False
        Dim blnGotNoConnectyData As Boolean = False
        ' Start time for the elapsed spans shown in the retry status text and in the final
        ' access-rights message in the outer Finally.
        Dim dtStartDirect As DateTime = DateTime.Now
        Dim strSql As String = String.Empty
        Dim iTelPatients As Integer = 0
        ' Resets shared answer state before loading. Practice_Agb_NotAvailable becomes a
        ' one-element array whose only element is Nothing, not an empty array.
        LastAnswer_Agb_NotAvailable = MsgBoxResult.Cancel
        Practice_Agb_NotAvailable = New String(0) {}
        Dim cmd_Dialog_Patiënten As New OleDbCommand
        ' Any text collected here, such as " retry1" from a failed open or a single space after an
        ' empty read, makes the outer Finally show the red access-rights message, even when the
        ' data was loaded in the end.
        Dim strPatienTimeOut As String = String.Empty
        Dim strCurrentText As String
        Dim elapsedSpan As TimeSpan

        ' Cleared first so that each later step writes its own progress text into the status bar.
        lblStatusBarAccesstext.Content = ""

        'Connectie openen
        Try
            ' State is a flags value, so the Open bit is tested with And. con is shared and is
            ' opened here only if needed. This method never closes it, and every later command
            ' reuses it.
            If Not ((con.State And ConnectionState.Open) = ConnectionState.Open) Then
                con.Open()
            End If
        Catch ex As OleDbException
            Dim strError As String = "Patiëntgegevens opvragen... verbinding openen niet geslaagd"
            lblStatusBarAccesstext.Content = strError
            lblStartUP.Content = strError
            lblPatientgegevens.Content = strError
            strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
            ProgressBar.Visibility = Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            Exit Sub
        Catch ex As Exception
            Dim strError As String = "Patiëntgegevens opvragen... verbinding openen niet geslaagd"
            lblStatusBarAccesstext.Content = strError
            lblStartUP.Content = strError
            lblPatientgegevens.Content = strError
            strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
            ProgressBar.Visibility = Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            Exit Sub
        End Try

        Try
            lblStatusBarAccesstext.Content = "Database openen... stap connectie.."
            ' Only the single-patient view gets an indeterminate bar here. In list mode the bar
            ' becomes determinate later, once the number of rows is known.
            If Not m_bOpenFromTabPoint Then
                ProgressBar.Visibility = Visibility.Visible
                ProgressBar.Width = 150
                ProgressBar.IsIndeterminate = True
            End If
            'Connectie openen
            lblStatusBarAccesstext.Content = "Database openen... stap connectie..."

            ' database proberen te openen
            lblStatusBarAccesstext.Content = "Database openen... stap connectie.... aantal patiënten"

            ' Counts patients whose OutOfPractice_ID is 0. The result, iTelPatients, is passed on
            ' to Show_Patient for every row read below.
            strSql = ""
            strSql = strSql & "SELECT "
            strSql = strSql & "COUNT(Patient_ID) AS Practice_NumberOfPatients "
            strSql = strSql & "FROM Patient "
            strSql = strSql & "WHERE Patient.OutOfPractice_ID = 0 "

            cmd_Dialog_Patiënten = New OleDbCommand(strSql, con)
            ' The SQL Server path retries the open. The wait cursor set at the retry label is
            ' reset only by the Finally blocks at the end.
            If IsSQLServer Then
                Dim iRetry As Integer = 0
retry:
                Mouse.OverrideCursor = Cursors.Wait

                Try
                    If Not ((cmd_Dialog_Patiënten.Connection.State And ConnectionState.Open) = ConnectionState.Open) Then
                        cmd_Dialog_Patiënten.Connection.Open()
                    End If
                    If ((cmd_Dialog_Patiënten.Connection.State And ConnectionState.Open) = ConnectionState.Open) Then
                        ' Proceed with database operation
                    Else
                        GoTo retry
                    End If
                Catch ex1 As OleDbException
                    ' Each failed open adds " retryN" to strPatienTimeOut and closes a half-open
                    ' connection before the next try. The fourth failure raises iRetry to 4, which
                    ' passes the > 3 test and gives up. So there are at most four attempts, and
                    ' any retry also marks the final status red.
                    iRetry = iRetry + 1
                    strPatienTimeOut = strPatienTimeOut & " retry" & iRetry.ToString
                    If ((cmd_Dialog_Patiënten.Connection.State And ConnectionState.Open) = ConnectionState.Open) Then
                        cmd_Dialog_Patiënten.Connection.Close()
                    End If
                    If iRetry > 3 Then
                        Dim strError As String = "Aantal patiënten: de MeldaVik database kan niet worden geopend. Er zijn 3 pogingen daartoe gedaan"
                        lblStatusBarAccesstext.Content = strError
                        lblStartUP.Content = strError
                        lblPatientgegevens.Content = strError
                        ProgressBar.Visibility = Visibility.Hidden
                        ProgressBar.Width = 0
                        ProgressBar.IsIndeterminate = False
                        MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                        Exit Sub
                    End If
                    ' The elapsed time is shown as hours, minutes and seconds. For example, 75
                    ' seconds since dtStartDirect reads "00:01:15".
                    elapsedSpan = DateTime.Now - dtStartDirect
                    lblStatusBarAccesstext.Content = "Database openen... stap connectie" & " - time out " & elapsedSpan.ToString("hh':'mm':'ss") & ". [retry " & iRetry.ToString.Trim & "]"
                    GoTo retry
                Catch ex As Exception
                    Dim strError As String = "Aantal patiënten: de MeldaVik database kan niet worden geopend"
                    lblStatusBarAccesstext.Content = strError
                    lblStartUP.Content = strError
                    strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
                    ProgressBar.Visibility = Visibility.Hidden
                    ProgressBar.Width = 0
                    ProgressBar.IsIndeterminate = False
                    MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    Exit Sub
                End Try

            Else
                ' Other providers get a single open attempt with no retry counter.
                Try
                    If Not ((cmd_Dialog_Patiënten.Connection.State And ConnectionState.Open) = ConnectionState.Open) Then
                        cmd_Dialog_Patiënten.Connection.Open()
                    End If
                Catch EX As OleDbException
                    Dim strError As String = "Aantal patiënten: de MeldaVik database kan niet worden geopend"
                    lblStatusBarAccesstext.Content = strError
                    lblStartUP.Content = strError
                    lblPatientgegevens.Content = strError
                    strError = strError + "." & Environment.NewLine & Environment.NewLine & EX.Message
                    ProgressBar.Visibility = Visibility.Hidden
                    ProgressBar.Width = 0
                    ProgressBar.IsIndeterminate = False
                    MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    Exit Sub
                Catch ex As Exception
                    Dim strError As String = "Aantal patiënten: de MeldaVik database kan niet worden geopend"
                    lblStatusBarAccesstext.Content = strError
                    lblStartUP.Content = strError
                    lblPatientgegevens.Content = strError
                    strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
                    ProgressBar.Visibility = Visibility.Hidden
                    ProgressBar.Width = 0
                    ProgressBar.IsIndeterminate = False
                    MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    Exit Sub
                End Try
            End If

            ' Reached only after one of the branches above left the connection open or fell
            ' through. Without the Open bit the count cannot run, so the call ends here.
            If ((cmd_Dialog_Patiënten.Connection.State And ConnectionState.Open) = ConnectionState.Open) Then
                ' we wanneer hier zijn gekomen is de database open
                Try
                    lblStatusBarAccesstext.Content = "Database openen... aantal patiënten"
                    Dim Reader As OleDbDataReader
                    Reader = cmd_Dialog_Patiënten.ExecuteReader(CommandBehavior.Default)
                    ' COUNT returns a single row. With no row at all, iTelPatients stays 0, and a
                    ' DBNull value would make CInt throw into the catch below.
                    While Reader.Read
                        iTelPatients = CInt(Reader("Practice_NumberOfPatients"))
                    End While
                    Reader.Close()
                Catch ex As OleDbException
                    Dim strError As String = "Aantal patiënten: de MeldaVik database kan niet worden geopend."
                    lblStatusBarAccesstext.Content = strError
                    lblStartUP.Content = strError
                    lblPatientgegevens.Content = strError
                    strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
                    ProgressBar.Visibility = Visibility.Hidden
                    ProgressBar.Width = 0
                    ProgressBar.IsIndeterminate = False
                    MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    Exit Sub
                Catch ex As Exception
                    Dim strError As String = "Aantal patiënten: de MeldaVik database kan niet worden geopend."
                    lblStatusBarAccesstext.Content = strError
                    lblStartUP.Content = strError
                    lblPatientgegevens.Content = strError
                    strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
                    ProgressBar.Visibility = Visibility.Hidden
                    ProgressBar.Width = 0
                    ProgressBar.IsIndeterminate = False
                    MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    Exit Sub
                End Try
            Else
                ' database kan niet worden geopend
                Dim strError As String = "Database openen... de verbinding kan niet worden geopend. Aantal patiënten opvragen niet geslaagd"
                lblStatusBarAccesstext.Content = strError
                ProgressBar.Visibility = Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False
                MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                Exit Sub
            End If

            lblStartUP.Content = "Verbinding maken met de database... patiëntgegevens..."
            Try
                ' Selects the tariff rows of three ID ranges. Each range's bounds are exclusive,
                ' so an ID equal to a _Start or _End value is left out. ORDER BY keeps the list in
                ' ID order.
                strSql = "Select "
                strSql = strSql & "TariffPrivate_ID, "
                strSql = strSql & "Abbreviation_Dutch, "
                strSql = strSql & "Description_Dutch "
                strSql = strSql & "FROM TariffPrivate "
                strSql = strSql & "WHERE "
                strSql = strSql & "((TariffPrivate_ID > " & TariffPrivate.Recept_Start & ") "
                strSql = strSql & "AND "
                strSql = strSql & "(TariffPrivate_ID < " & TariffPrivate.Recept_End & ")) "
                strSql = strSql & "OR "
                strSql = strSql & "((TariffPrivate_ID > " & TariffPrivate.Allergie_Start & ") "
                strSql = strSql & "AND "
                strSql = strSql & "(TariffPrivate_ID < " & TariffPrivate.Allergie_End & ")) "
                strSql = strSql & "OR "
                strSql = strSql & "((TariffPrivate_ID > " & TariffPrivate.Covid_Start & ") "
                strSql = strSql & "AND "
                strSql = strSql & "(TariffPrivate_ID < " & TariffPrivate.Covid_End & ")) "
                strSql = strSql & "ORDER BY TariffPrivate_ID"

                lblPatientgegevens.Content = "Recepten opvragen..."
                lblStatusBarAccesstext.Content = "Database openen... recepten opvragen..."

                cmd_Dialog_Patiënten = New OleDbCommand(strSql, con)

                If Not ((cmd_Dialog_Patiënten.Connection.State And ConnectionState.Open) = ConnectionState.Open) Then
                    cmd_Dialog_Patiënten.Connection.Open()
                End If

                ' Each row becomes a Tarief with an empty Dosage. A DBNull abbreviation or
                ' description makes CStr throw, which ends the call through the catch below.
                Using Reader As OleDbDataReader = cmd_Dialog_Patiënten.ExecuteReader(CommandBehavior.Default)
                    Dim lstTarieven As New List(Of Tarief)

                    While Reader.Read
                        Dim _tarief As New Tarief With {
                            .Abbreviation_Dutch = CStr(Reader("Abbreviation_Dutch")),
                            .Description_Dutch = CStr(Reader("Description_Dutch")),
                            .TariffPrivate_ID = CInt(Reader("TariffPrivate_ID")),
                            .Dosage = ""
                        }
                        lstTarieven.Add(_tarief)
                    End While

                    ' CurrentTarieven is replaced as a whole only after every row has been read. A
                    ' failure part-way through leaves the list from an earlier call in place.
                    CurrentTarieven = New Tarieven With {
                        .Tarief = lstTarieven
                    }
                    Reader.Close()
                End Using

            Catch ex As OleDbException
                Dim strError As String = "Aantal recepten: de MeldaVik database kan niet worden geopend"
                lblStatusBarAccesstext.Content = strError
                lblStartUP.Content = strError
                lblPatientgegevens.Content = strError
                strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
                ProgressBar.Visibility = Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False
                MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                Exit Sub
            Catch ex As Exception
                Dim strError As String = "Aantal recepten: de MeldaVik database kan niet worden geopend"
                lblStatusBarAccesstext.Content = strError
                lblStartUP.Content = strError
                lblPatientgegevens.Content = strError
                strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
                ProgressBar.Visibility = Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False
                MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                Exit Sub
            End Try

            ' Holds the patient reader so the Finally below can close it after a failed row.
            Dim readerPatienten As OleDbDataReader = Nothing
            Try
                ' strWhere is appended after "Patient_ID = " exactly as given, so the caller must
                ' pass text that completes valid SQL. Only list mode goes on past the first row
                ' that comes back.
                strSql = "Select "
                strSql = strSql & "Patient_ID, "
                strSql = strSql & "Card_Number, "
                strSql = strSql & "BirthDate, "
                strSql = strSql & "Gender_ID, "
                strSql = strSql & "Initials, "
                strSql = strSql & "FirstName, "
                strSql = strSql & "FirstName_Use_ID, "
                strSql = strSql & "LastName, "
                strSql = strSql & "LastName_Partner, "
                strSql = strSql & "LastName_Order_ID, "
                strSql = strSql & "Address, "
                strSql = strSql & "PostalCode, "
                strSql = strSql & "City, "
                strSql = strSql & "Invoice_Sofi_Number, "
                strSql = strSql & "Country_ID, "
                strSql = strSql & "E_Mail, "
                strSql = strSql & "Telephone_Private, "
                strSql = strSql & "Telephone_Mobile, "
                strSql = strSql & "OutOfPractice_ID, "
                strSql = strSql & "LastModified_AnamnesisMedical, "
                strSql = strSql & "ASA_ID, "
                strSql = strSql & "Photo_Enface, "
                strSql = strSql & "MedicalInfo, "
                strSql = strSql & "DetailsAnamnesisMedical, "
                strSql = strSql & "DetailsAnamnesisSocial "
                strSql = strSql & "FROM Patient "
                strSql = strSql & "WHERE Patient_ID = "
                strSql = strSql & strWhere

                lblPatientgegevens.Content = "Patiëntgegevens opvragen..."
                lblStatusBarAccesstext.Content = "Database openen... patiëntgegevens opvragen..."

                ' List mode rebinds datagridPatienten to the shared CurrentPatienten collection
                ' before any rows are read, then styles its columns.
                If m_bOpenFromTabPoint Then
                    Dim _datagrid As DataGrid = datagridPatienten

                    _datagrid.AlternatingRowBackground = Brushes.AliceBlue
                    ' Items.Clear is not allowed while ItemsSource is set, so ItemsSource is
                    ' cleared first and bound again afterwards.
                    _datagrid.ItemsSource = Nothing
                    _datagrid.Items.Clear()
                    _datagrid.ItemsSource = CurrentPatienten

                    Dim ColumnNumber As Integer = 0

                    ' Columns are styled by position, so the grid must already define at least 15
                    ' columns (indices 0 to 14). Otherwise the index throws into the catch below.
                    ' A missing style resource gives Nothing and leaves that column unstyled.
                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderCenter"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellCenter"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderCenter"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellCenter"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderCenter"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellCenter"), Style)
                    ' Column 2 is the only column the user can edit. Every other styled column is
                    ' read-only.
                    _datagrid.Columns(ColumnNumber).IsReadOnly = False

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderCenter"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellCenter"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderCenter"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellLeft"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderCenter"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellCenter"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderLeft"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellLeft"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderLeft"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellLeft"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderCenter"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellCenter"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderCenter"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellCenter"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderLeft"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellLeft"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderLeft"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellLeft"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderCenter"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellCenter"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderCenter"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellCenter"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                    ColumnNumber += 1

                    _datagrid.Columns(ColumnNumber).HeaderStyle = DirectCast(TryFindResource("DataGridHeaderCenter"), Style)
                    _datagrid.Columns(ColumnNumber).CellStyle = DirectCast(TryFindResource("DataGridCellCenter"), Style)
                    _datagrid.Columns(ColumnNumber).IsReadOnly = True

                End If


                ' The patient query runs on the shared con. If the connection is not open, the
                ' whole read is skipped and control goes on to my_exit with nothing filled.
                cmd_Dialog_Patiënten = New OleDbCommand(strSql, con)
                Dim iTeller As Integer = 0
                Dim iTel As Integer = 0

                If (cmd_Dialog_Patiënten.Connection.State And ConnectionState.Open) = ConnectionState.Open Then

                    lblStatusBarAccesstext.Content = "Database openen... patiëntgegevens... openen..."

                    Dim reader As OleDbDataReader
                    reader = cmd_Dialog_Patiënten.ExecuteReader(CommandBehavior.Default)

                    If m_bOpenFromTabPoint Then
                        ' A data reader only moves forward, so list mode reads every row once just
                        ' to count them. It then closes and re-executes the command before the
                        ' real pass.
                        While reader.Read
                            iTeller = iTeller + 1
                        End While

                        If iTeller > 0 Then
                            ProgressBar.Visibility = Visibility.Visible
                            ProgressBar.Width = 150
                            ProgressBar.IsIndeterminate = False
                            iTel = 0
                            ProgressBar.Maximum = iTeller
                            ProgressBar.Minimum = 0
                            ProgressBar.Value = 0
                            ' The counter starts at "1 / n". Each processed row later rewrites it
                            ' as "i / n", and the plural form is chosen by whether n differs from
                            ' 1.
                            lblStatusBar_Browser.Content = String.Format("{0} / {1} {2}", "1", iTeller.ToString, IIf(iTeller <> 1, "patiënten", "patiënt"))
                            lblStatusBar_Browser.Visibility = Visibility.Visible
                        End If

                        ' openen voor vullen
                        reader.Close()
                        reader = cmd_Dialog_Patiënten.ExecuteReader(CommandBehavior.Default)

                    End If
                    ' Copied after any re-execution so the inner Finally closes the reader
                    ' actually in use, even when a row throws.
                    readerPatienten = reader

                    ' gegevens patiënteninvullen
                    strCurrentText = String.Empty
                    Dim strName As String = String.Empty
                    ' The "** " prefix makes strCurrentText non-empty even when no row is read. So
                    ' the "not found" branch after the loop is reached only when bNextInstance is
                    ' False.
                    If bNextInstance Then
                        strCurrentText = strCurrentText + "** "
                    End If

                    While reader.Read
                        strName = ""
                        ' lezen van record
                        strPatientADDR_LastName = reader("LastName").ToString
                        ' The combined own and partner name only decides whether the order switch
                        ' runs. Order 2 uses the partner name alone, 3 puts partner before own
                        ' ("Partner-Own"), 4 puts own before partner, and any other value uses the
                        ' own name. Each part passes through PlacePreFixInFront.
                        strPatientADDR_LastName = strPatientADDR_LastName & Trim(If(reader("LastName_Partner").ToString, ""))
                        If strPatientADDR_LastName <> "" Then
                            If reader("LastName_Order_ID").ToString = "2" Then
                                strPatientADDR_LastName = Trim(PlacePreFixInFront(If(reader("LastName_Partner").ToString, "")))
                            ElseIf reader("LastName_Order_ID").ToString = "3" Then
                                strPatientADDR_LastName = Trim(PlacePreFixInFront(If(reader("LastName_Partner").ToString, ""))) & "-" & Trim(PlacePreFixInFront(If(reader("LastName").ToString, "")))
                            ElseIf reader("LastName_Order_ID").ToString = "4" Then
                                strPatientADDR_LastName = Trim(PlacePreFixInFront(If(reader("LastName").ToString, ""))) & "-" & Trim(PlacePreFixInFront(If(reader("LastName_Partner").ToString, "")))
                            Else
                                strPatientADDR_LastName = Trim(PlacePreFixInFront(If(reader("LastName").ToString, "")))
                            End If
                        Else
                            strPatientADDR_LastName = Trim(PlacePreFixInFront(If(reader("LastName").ToString, "")))
                        End If
                        lblStatusBarAccesstext.Content = "Database openen... patiënt " & strPatientADDR_LastName

                        ' The number is trimmed, then classified. "999999999" or an empty value
                        ' means no number. An 8-digit value gets a leading zero, so "12345678"
                        ' becomes "012345678". Anything else counts as a number as it stands.
                        strPatientADDR_VNummer = reader("Invoice_Sofi_Number").ToString.Trim
                        If strPatientADDR_VNummer = "999999999" Then
                            blnPatient_HasBSN = False
                        ElseIf strPatientADDR_VNummer.Length = 8 Then
                            strPatientADDR_VNummer = "0" & strPatientADDR_VNummer
                            blnPatient_HasBSN = True
                        ElseIf strPatientADDR_VNummer.Trim = "" Then
                            blnPatient_HasBSN = False
                        Else
                            blnPatient_HasBSN = True
                        End If
                        If Not blnPatient_HasBSN Then
                            strBSN_db = ""
                            strBSN_URLEncoded = ""
                        Else
                            ' Only a real number is hashed. Without one, both the hash and its
                            ' URL-encoded form stay empty strings on the patient object.
                            strBSN_db = EncodeSHA256(strPatientADDR_VNummer)
                            ' de hash moet nu alsnog URL encoded worden
                            strBSN_URLEncoded = WebUtility.UrlEncode(strBSN_db)
                        End If
                        With lblBSN_Value
                            ' Val turns the text into a number before formatting. "012345678" is
                            ' shown as "01 23 45 678", and an empty value as "00 00 00 000".
                            .Text = Format(Val(strPatientADDR_VNummer), "00 00 00 000")
                            .Visibility = Visibility.Visible
                        End With

                        iPatient_ID = CInt(reader("Patient_ID"))
                        With lblPatientnummer
                            ' The ID is grouped as digits. 1234567 shows as "(12) 3456-7", and 42
                            ' shows as "(00) 0004-2". The same text goes into strCurrentText and
                            ' MeldaVikNr.
                            .Text = Format(reader("Patient_ID"), "(00) 0000-0")
                            .Visibility = Visibility.Visible
                        End With
                        strCurrentText = strCurrentText & Format(reader("Patient_ID"), "(00) 0000-0")

                        strPatientADDR_Card_Number = reader("Card_Number").ToString
                        strPatientADDR_AMP_Number = Format(reader("Patient_ID"), "(00) 0000-0")

                        ' Gender_ID "1" is shown as [M]. Any other value, including an empty one,
                        ' is shown as [V].
                        If reader("Gender_ID").ToString = "1" Then
                            strCurrentText = strCurrentText & " [M] "
                            strName = strName & "[M] "
                        Else
                            strCurrentText = strCurrentText & " [V] "
                            strName = strName & "[V] "
                        End If

                        ' The addressing name uses the first name and falls back to the initials
                        ' when the first name is blank.
                        If Not reader("FirstName").ToString.Trim = "" Then
                            strName = strName & reader("FirstName").ToString.Trim
                        Else
                            strName = strName & reader("Initials").ToString.Trim
                        End If
                        strName = strName & " "

                        strCurrentText = strCurrentText & reader("Initials").ToString
                        strCurrentText = strCurrentText & " "
                        strPatientADDR_NameInitials = reader("Initials").ToString.Trim

                        ' Geboortedatum
                        strPatientADDR_BirthDate = Format(reader("BirthDate"), "dd/MM/yyyy")

                        ' The same Gender_ID test gives the patient object both a lowercase code
                        ' ("m" or "f") and a letter ("M" or "V").
                        If (reader("Gender_ID").ToString) = "1" Then
                            strPatientADDR_Gender = "m"
                            strPatientADDR_GenderLetter = "M"
                        Else
                            strPatientADDR_Gender = "f"
                            strPatientADDR_GenderLetter = "V"
                        End If

                        With lblGeboortedatum_Value
                            .Text = strPatientADDR_BirthDate
                            .Visibility = Visibility.Visible
                        End With
                        ' Photo_Enface holds a file name relative to GetCurrentPath_Photos. If the
                        ' image fails to load, strFile is cleared so that the gender icon below is
                        ' used instead.
                        Dim strFile As String = reader("Photo_Enface").ToString

                        If strFile <> "" Then
                            strFile = GetCurrentPath_Photos & strFile
                            Try
                                RibbonTab_Tab_Start_Group_Patient_Image_Gender.Source = New BitmapImage(New Uri(strFile))
                                RibbonTab_Tab_Start_Group_Patient.LargeImageSource = New BitmapImage(New Uri(strFile))
                                RibbonTab_Tab_Start_Group_Patient.SmallImageSource = New BitmapImage(New Uri(strFile))
                            Catch ex As Exception
                                strFile = ""
                            End Try

                        End If

                        ' The default icons come from relative pack paths whose size suffix is
                        ' taken from m_strExtraLargeImageSource or m_strLargeImageSource. Any load
                        ' error here is ignored, and the previous image stays.
                        If strFile = "" Then
                            Try
                                If reader("Gender_ID").ToString = "1" Then
                                    RibbonTab_Tab_Start_Group_Patient_Image_Gender.Source = New BitmapImage(New Uri(String.Concat("Images/businessperson2_", m_strExtraLargeImageSource, ".png"), UriKind.Relative))
                                    RibbonTab_Tab_Start_Group_Patient.LargeImageSource = New BitmapImage(New Uri(String.Concat("Images/businessperson2_", m_strExtraLargeImageSource, ".png"), UriKind.Relative))
                                    RibbonTab_Tab_Start_Group_Patient.SmallImageSource = New BitmapImage(New Uri(String.Concat("Images/businessperson2_", m_strLargeImageSource, ".png"), UriKind.Relative))
                                Else
                                    RibbonTab_Tab_Start_Group_Patient_Image_Gender.Source = New BitmapImage(New Uri(String.Concat("Images/businesswoman_", m_strExtraLargeImageSource, ".png"), UriKind.Relative))
                                    RibbonTab_Tab_Start_Group_Patient.LargeImageSource = New BitmapImage(New Uri(String.Concat("Images/businesswoman_", m_strExtraLargeImageSource, ".png"), UriKind.Relative))
                                    RibbonTab_Tab_Start_Group_Patient.SmallImageSource = New BitmapImage(New Uri(String.Concat("Images/businesswoman_", m_strLargeImageSource, ".png"), UriKind.Relative))
                                End If

                            Catch ex As Exception
                            End Try
                        End If


                        strPatientADDR_NameFirst = reader("FirstName").ToString.Trim

                        ' The order code is clamped to the range 0 to 5. A non-numeric value gives
                        ' Val 0, and a value such as 7 also becomes 0, so VekisCode is always a
                        ' single digit.
                        Dim iLastNameOrder As Int64
                        iLastNameOrder = CLng(Val(reader("LastName_Order_ID").ToString))
                        If iLastNameOrder < 0 Or iLastNameOrder > 5 Then iLastNameOrder = 0

                        strPatientADDR_LastNameOrder = iLastNameOrder.ToString

                        ' adresgegevens
                        strPatientADDR_Street = reader("Address").ToString.Trim
                        strPatientADDR_PostalCode = reader("PostalCode").ToString.Trim
                        strPatientADDR_Place = reader("City").ToString.Trim

                        strPatientADDR_NameSur = reader("LastName").ToString.Trim
                        ' A comma marks "name, particle". For "Berg, van", the name becomes "Berg"
                        ' and GetParticle supplies the particle. The partner particle below gets a
                        ' trailing space because it is later put directly in front of the partner
                        ' name.
                        Dim iPos As Integer = strPatientADDR_NameSur.IndexOf(",")
                        If iPos > -1 Then
                            strPatientADDR_Particle = GetParticle(strPatientADDR_NameSur)
                            strPatientADDR_NameSur = Trim(strPatientADDR_NameSur.Substring(0, iPos))
                        End If
                        strPatientADDR_PartnerName = reader("LastName_Partner").ToString.Trim
                        iPos = strPatientADDR_PartnerName.IndexOf(",")
                        If iPos > -1 Then
                            strPatientADDR_PartnerParticle = GetParticle(strPatientADDR_PartnerName) & " "
                            strPatientADDR_PartnerName = Trim(strPatientADDR_PartnerName.Substring(0, iPos))
                        End If

                        ' Codes 2 to 11 map to country names, and every other number, including 1,
                        ' maps to "Nederland". An empty or non-numeric Country_ID makes CInt
                        ' throw, which ends the call through the catch below.
                        Select Case CInt(reader("Country_ID").ToString.Trim)
                            Case 2
                                strPatientADDR_Country = "België"
                            Case 3
                                strPatientADDR_Country = "Duitsland"
                            Case 4
                                strPatientADDR_Country = "Frankrijk"
                            Case 5
                                strPatientADDR_Country = "Zwitserland"
                            Case 6
                                strPatientADDR_Country = "Engeland"
                            Case 7
                                strPatientADDR_Country = "Italië"
                            Case 8
                                strPatientADDR_Country = "Spanje"
                            Case 9
                                strPatientADDR_Country = "LU"
                            Case 10
                                strPatientADDR_Country = "Portugal"
                            Case 11
                                strPatientADDR_Country = "Denemarken"
                            Case Else
                                strPatientADDR_Country = "Nederland"
                        End Select

                        strPatientADDR_EMail = reader("E_Mail").ToString.Trim

                        ' Separators are removed and "0031" becomes "+31". A leading "06" becomes
                        ' "+316". For example, "06-1234 5678" becomes "+31612345678".
                        strPatientADDR_PhoneNumber = reader("Telephone_Private").ToString.Trim
                        If strPatientADDR_PhoneNumber <> "" Then
                            strPatientADDR_PhoneNumber = Replace(strPatientADDR_PhoneNumber, "-", "")
                            strPatientADDR_PhoneNumber = Replace(strPatientADDR_PhoneNumber, "/", "")
                            strPatientADDR_PhoneNumber = Replace(strPatientADDR_PhoneNumber, " ", "")
                            strPatientADDR_PhoneNumber = Replace(strPatientADDR_PhoneNumber, "0031", "+31")

                            strPatientADDR_PhoneNumber = strPatientADDR_PhoneNumber.Trim
                            If Strings.Left(strPatientADDR_PhoneNumber, 2).Trim = "06" Then
                                strPatientADDR_PhoneNumber = "+31" & strPatientADDR_PhoneNumber.Substring(1).Trim
                            End If

                            ' For a number that already starts with "+", a "06" at position 3
                            ' loses its zero. "+3106..." becomes "+316...".
                            Dim intHelper As Integer = strPatientADDR_PhoneNumber.IndexOf("+")
                            If intHelper = 0 Then
                                intHelper = strPatientADDR_PhoneNumber.IndexOf("06")
                                If intHelper = 3 Then
                                    strPatientADDR_PhoneNumber = strPatientADDR_PhoneNumber.Substring(0, intHelper).Trim & strPatientADDR_PhoneNumber.Substring(intHelper + 1)
                                Else
                                    intHelper = strPatientADDR_PhoneNumber.IndexOf("0")
                                    If intHelper = 0 Then
                                        strPatientADDR_PhoneNumber = strPatientADDR_PhoneNumber.Substring(0, intHelper).Trim
                                    End If
                                End If
                            Else
                                ' A number without "+" is treated as Dutch. "020-1234567" loses
                                ' its separators and leading zero and becomes "+31201234567",
                                ' while "201234567" simply gets "+31" in front.
                                intHelper = strPatientADDR_PhoneNumber.IndexOf("0")
                                If intHelper = 0 Then
                                    strPatientADDR_PhoneNumber = "+31" & strPatientADDR_PhoneNumber.Substring(1).Trim
                                Else
                                    strPatientADDR_PhoneNumber = "+31" & strPatientADDR_PhoneNumber
                                End If
                            End If
                            ' schonen van phonenumber
                            If strPatientADDR_PhoneNumber.Length > 16 Then
                                ' Anything longer than 16 characters is cut to its first 16,
                                ' whatever the digits mean.
                                strPatientADDR_PhoneNumber = strPatientADDR_PhoneNumber.Substring(0, 16)
                            End If
                        End If


                        ' The mobile number goes through exactly the same normalisation steps as
                        ' the private number above.
                        strPatientADDR_GSM = reader("Telephone_Mobile").ToString.Trim
                        If strPatientADDR_GSM <> "" Then
                            strPatientADDR_GSM = Replace(strPatientADDR_GSM, "-", "")
                            strPatientADDR_GSM = Replace(strPatientADDR_GSM, "/", "")
                            strPatientADDR_GSM = Replace(strPatientADDR_GSM, " ", "")
                            strPatientADDR_GSM = Replace(strPatientADDR_GSM, "0031", "+31")

                            strPatientADDR_GSM = strPatientADDR_GSM.Trim
                            If Strings.Left(strPatientADDR_GSM, 2).Trim = "06" Then
                                strPatientADDR_GSM = "+31" & strPatientADDR_GSM.Substring(1).Trim
                            End If

                            Dim intHelper As Integer = strPatientADDR_GSM.IndexOf("+")
                            If intHelper = 0 Then
                                intHelper = strPatientADDR_GSM.IndexOf("06")
                                If intHelper = 3 Then
                                    strPatientADDR_GSM = strPatientADDR_GSM.Substring(0, intHelper).Trim & strPatientADDR_GSM.Substring(intHelper + 1)
                                Else
                                    intHelper = strPatientADDR_GSM.IndexOf("0")
                                    If intHelper = 0 Then
                                        strPatientADDR_GSM = strPatientADDR_GSM.Substring(0, intHelper).Trim
                                    End If
                                End If
                            Else
                                intHelper = strPatientADDR_GSM.IndexOf("0")
                                If intHelper = 0 Then
                                    strPatientADDR_GSM = "+31" & strPatientADDR_GSM.Substring(1).Trim
                                Else
                                    strPatientADDR_GSM = "+31" & strPatientADDR_GSM
                                End If
                            End If
                            ' schonen van phonenumber
                            If strPatientADDR_GSM.Length > 16 Then
                                strPatientADDR_GSM = strPatientADDR_GSM.Substring(0, 16)
                            End If

                        End If

                        Dim iOutOfPractice As Integer = CInt(reader("OutOfPractice_ID").ToString.Trim)
                        strASA_ID_DB = reader("ASA_ID").ToString

                        ' The "/" in the format string is replaced by the culture's date
                        ' separator. So the compares with "30-12-1899" (the zero OLE Automation
                        ' date) and "01-01-2000" match only under a culture that uses "-". List
                        ' mode turns these into "-" and "incompleet", and an ASA_ID of "0" always
                        ' gives "-".
                        strLastModified_AnamnesisMedical_db = Format(reader("LastModified_AnamnesisMedical"), "dd/MM/yyyy")
                        If m_bOpenFromTabPoint Then
                            If strASA_ID_DB = "0" Then
                                strLastModified_AnamnesisMedical_db = "-"
                            Else
                                ' datumverwerking
                                If strLastModified_AnamnesisMedical_db = "30-12-1899" Then
                                    strLastModified_AnamnesisMedical_db = "-"
                                ElseIf strLastModified_AnamnesisMedical_db = "01-01-2000" Then
                                    strLastModified_AnamnesisMedical_db = "incompleet"
                                End If
                            End If
                        End If

                        ' The final addressing name reads as "[M] FirstName LastName", with the
                        ' surname in the order chosen by the switch above.
                        strName = strName & strPatientADDR_LastName.Trim

                        With lblAanschrijfnaam
                            .Text = strName
                            .Visibility = Visibility.Visible
                        End With

                        ' Each row adds one line to strCurrentText, for example "(00) 0004-2 [M]
                        ' J. Name   (birth date)". An empty strCurrentText after the loop is the
                        ' sign that no row was read.
                        strCurrentText = strCurrentText & strPatientADDR_LastName.Trim
                        strCurrentText = strCurrentText & "   ("
                        strCurrentText = strCurrentText & Format(reader("BirthDate"), "dd/MM/yyyy")
                        strCurrentText = strCurrentText & ")"
                        strCurrentText = strCurrentText & Environment.NewLine

                        strMedicalInfo = reader("MedicalInfo").ToString
                        strDetailsAnamnesisMedical = reader("DetailsAnamnesisMedical").ToString
                        strDetailsAnamnesisSocial = reader("DetailsAnamnesisSocial").ToString


                        ' CurrentPatient is replaced for every row before the awaited call. It
                        ' starts with an empty ActivationUrl and ReminderUrl, StatusActivated "-"
                        ' and EMail_Verzonden "Nee".
                        CurrentPatient = New Patient With {
                            .AnamneseDatum = strLastModified_AnamnesisMedical_db,
                            .Initials = strPatientADDR_NameInitials,
                            .FirstName = strPatientADDR_NameFirst,
                            .LastName = strPatientADDR_NameSur,
                            .Particle = strPatientADDR_Particle,
                            .PartnerName = strPatientADDR_PartnerParticle & strPatientADDR_PartnerName,
                            .VekisCode = strPatientADDR_LastNameOrder,
                            .Aanschrijfnaam = strPatientADDR_LastName,
                            .Address = strPatientADDR_Street,
                            .City = strPatientADDR_Place,
                            .PostalCode = strPatientADDR_PostalCode,
                            .Country = strPatientADDR_Country,
                            .ActivationUrl = mActivationUrl,
                            .ReminderUrl = mReminderUrl,
                            .StatusActivated = "-",
                            .Birthdate = strPatientADDR_BirthDate,
                            .BSN = strPatientADDR_VNummer,
                            .BsnHashed = strBSN_db,
                            .BsnHashedURL = strBSN_URLEncoded,
                            .Gender = strPatientADDR_Gender,
                            .Geslacht = strPatientADDR_GenderLetter,
                            .EMail = strPatientADDR_EMail,
                            .EMail_Verzonden = "Nee",
                            .Height = strPatientADDR_Length,
                            .Weight = strPatientADDR_Weight,
                            .PatientNr = strPatientADDR_Card_Number,
                            .Patient_ID = iPatient_ID,
                            .MeldaVikNr = strPatientADDR_AMP_Number,
                            .MedicalInfo = strMedicalInfo,
                            .DetailsAnamnesisMedical = strDetailsAnamnesisMedical,
                            .DetailsAnamnesisSocial = strDetailsAnamnesisSocial,
                            .MTI = ""
                        }

                        ' While awaiting, this method is suspended and the reader stays open.
                        ' After the first connection failure, later rows skip this call entirely.
                        If Not blnNoDatabase Then
                            Await Show_Patient(iOperator_ID, iTelPatients, iPatient_ID)
                        End If

                        ' In list mode, this method itself adds a row to CurrentPatienten only
                        ' when a connection marker is seen or after one has already been seen.
                        ' Other rows are not added here.
                        If m_bOpenFromTabPoint Then
                            If blnNoDatabase Then
                                CurrentPatienten.Add(CurrentPatient)
                            Else
                                ' CurrentPatient was built with an empty ActivationUrl, so a match
                                ' here means the value changed after the Await began. Only "Geen
                                ' database" also sets blnGotNoConnectyData.
                                If (CurrentPatient.ActivationUrl = "Geen verbinding") Then
                                    blnNoDatabase = True
                                    CurrentPatienten.Add(CurrentPatient)

                                ElseIf (CurrentPatient.ActivationUrl = "Geen database") Then
                                    blnNoDatabase = True
                                    blnGotNoConnectyData = True
                                    CurrentPatienten.Add(CurrentPatient)

                                End If

                            End If

                            ' Advances the "i / n" counter and the progress bar by one per
                            ' processed row, but only when the counting pass found rows.
                            If m_bOpenFromTabPoint Then
                                If iTeller > 0 Then
                                    iTel = iTel + 1
                                    lblStatusBar_Browser.Content = String.Format("{0} / {1} {2}", iTel.ToString, iTeller.ToString, IIf(iTeller <> 1, "patiënten", "patiënt"))
                                    UpdateProgressBar(ProgressBar.Value + 1)

                                End If
                            End If
                        Else
                            ' The single-patient view stops after the first row, even if strWhere
                            ' matched more than one.
                            Exit While
                        End If
                    End While

                    reader.Close()

                    ' With no row read, the message is shown and a space is added to
                    ' strPatienTimeOut, which later turns the status red. Only the single view
                    ' jumps straight to my_exit.
                    If strCurrentText = String.Empty Then
                        lblPatientgegevens.Content = "Patiëntgegevens opvragen... niet geslaagd."
                        strPatienTimeOut = strPatienTimeOut & " "
                        ' With no patient read, the single-patient view has nothing to show.
                        If Not m_bOpenFromTabPoint Then GoTo my_exit
                    Else
                        ' An "<error>" marker in the label text closes the window when it was
                        ' opened for a date check. Otherwise the marker is removed, line breaks
                        ' become spaces, and the text is copied to lblClickFirst and lblStartUP.
                        If InStr(lblPatientgegevens.Content.ToString, "<error>") > 0 Then
                            If m_bOpenForCheckDate Then
                                Me.Close()
                                Exit Sub
                            Else
                                lblPatientgegevens.Content = Replace(lblPatientgegevens.Content.ToString, "<error>", "")
                                lblPatientgegevens.Content = Replace(lblPatientgegevens.Content.ToString, Environment.NewLine, " ")
                                lblClickFirst.Content = Replace(lblPatientgegevens.Content.ToString, "<error>", "")
                                lblStartUP.Content = Replace(lblPatientgegevens.Content.ToString, "<error>", "")
                            End If
                        Else
                            lblPatientgegevens.Content = ""
                        End If
                    End If

                    ' List mode finishes here. It shows a summary, rebinds the grid and jumps to
                    ' my_exit, so none of the single-patient steps below run.
                    If m_bOpenFromTabPoint Then
                        Dim iTel1 As Integer
                        If CurrentPatienten.Count = 0 Then
                            With lbl_StatusPatient_Exists
                                .Content = "Er zijn geen patiënten gevonden die voldoen aan de zoekopdracht"
                                .Visibility = Visibility.Visible
                            End With
                            lbl_InformatieDatum_Exists.Visibility = Visibility.Hidden
                        Else
                            iTel1 = 0
                            ' The label test does not depend on the patient. So iTel1 is either 0
                            ' or the number of patients whose EMail2Send is False, depending on
                            ' whether lbl_InformatieDatum_Exists already holds "Informatiedatum ".
                            For Each _patient As Patient In CurrentPatienten
                                If _patient.EMail2Send = False Then
                                    If InStr(lbl_InformatieDatum_Exists.Content.ToString, "Informatiedatum ") > 0 Then
                                        iTel1 = iTel1 + 1
                                    End If
                                End If
                            Next
                            If iTel1 > 0 Then
                                With lbl_StatusPatient_Exists
                                    .Content = String.Format("De ingestelde waarde voor niet opnieuw verzenden van e-mail is {0} maanden", DelayTimeInMonths.ToString)
                                    .Visibility = Visibility.Visible
                                End With
                                With lbl_InformatieDatum_Exists
                                    ' The cutoff date is today moved back DelayTimeInMonths
                                    ' months. With a setting of 6, it shows the date six months
                                    ' ago in dd/MM/yyyy form.
                                    .Content = String.Format("Alléén als de verstuurde e-mail ouder is dan {0} wordt standaard verzonden, afwijken kan door vinken van extra regels", Format(DateAdd(DateInterval.Month, -DelayTimeInMonths, Now), "dd/MM/yyyy"))
                                    .Visibility = Visibility.Visible
                                End With
                            Else
                                lbl_InformatieDatum_Exists.Visibility = Visibility.Hidden
                                lbl_StatusPatient_Exists.Visibility = Visibility.Hidden
                            End If
                            SetMailEnabled()
                        End If

                        lblSendMail_Exists.Visibility = Visibility.Hidden
                        lbl_URL_Exists.Visibility = Visibility.Hidden

                        ' ItemsSource is set again and refreshed so the grid shows rows added to
                        ' CurrentPatienten during the loop. The grid is made visible only if it
                        ' was hidden.
                        With datagridPatienten
                            .ItemsSource = CurrentPatienten
                            .Items.Refresh()
                            If .Visibility = Visibility.Hidden Then .Visibility = Visibility.Visible
                        End With


                        btnSendMail_Serial.Visibility = Visibility.Visible
                        SetMailEnabled()

                        ' A connection failure overrides the normal texts and hides the bulk-send
                        ' button, so nothing can be sent from a list built without the remote
                        ' data.
                        If blnNoDatabase Then
                            If blnGotNoConnectyData Then
                                lbl_InformatieDatum_Exists.Content = "De verbinding met de database kan niet worden gemaakt"
                            Else
                                lbl_InformatieDatum_Exists.Content = "De verbinding met meamadica | dental kan niet worden gemaakt"
                            End If
                            lbl_InformatieDatum_Exists.Visibility = Visibility.Visible
                            lbl_StatusPatient_Exists.Content = ""
                            btnSendMail_Serial.Visibility = Visibility.Hidden
                        Else
                            btnSendMail_Serial.Visibility = Visibility.Visible
                        End If

                        ' Skips the single-patient block. The labels that explain the rules are
                        ' then set after my_exit.
                        GoTo my_exit

                    Else
                        ' pati läden indien nog niet aanwezig
                        CurrentPatienten.Add(CurrentPatient)
                    End If

                    ' ASA van laatste verzending
                    lblAsaCurrent_Value.Foreground = New SolidColorBrush(Colors.Black) ' problemen?

                    ' An ASA_ID of "0" means no score. Otherwise the score is shown, in red when
                    ' its value is above 2, so "3" turns red and "2" stays black.
                    If strASA_ID_DB = "0" Then
                        lblAsaCurrent_Tekst.Content = "Gevalideerde Asa score:"
                        lblAsaCurrent_Value.Content = ""
                        lblAsaCurrent_Date.Content = "niet bepaald"
                    Else
                        If Val(strASA_ID_DB) > 2 Then
                            lblAsaCurrent_Value.Foreground = New SolidColorBrush(Colors.Red) ' problemen?
                        End If
                        lblAsaCurrent_Value.Content = strASA_ID_DB
                        ' In the single view, the raw date string arrives here unchanged, because
                        ' the list-mode rewrite above did not run. "30-12-1899" marks the score as
                        ' not validated, "01-01-2000" as incomplete, and any other date is shown
                        ' as "op date".
                        If strLastModified_AnamnesisMedical_db = "30-12-1899" Then
                            lblAsaCurrent_Tekst.Content = "Asa score in MeldaVik:"
                            strLastModified_AnamnesisMedical_db = "(niet gevalideerd)"
                        Else
                            lblAsaCurrent_Tekst.Content = "Laatste gevalideerde Asa score in MeldaVik:"
                            If strLastModified_AnamnesisMedical_db = "01-01-2000" Then
                                strLastModified_AnamnesisMedical_db = "(incompleet vastgelegd)"
                            Else
                                strLastModified_AnamnesisMedical_db = "op " & strLastModified_AnamnesisMedical_db
                            End If
                        End If
                        lblAsaCurrent_Date.Content = strLastModified_AnamnesisMedical_db
                    End If

                    ' The email status texts are built from CurrentPatient properties and label
                    ' contents that this method never sets. So their outcome depends on what the
                    ' awaited Show_Patient call and earlier state left there.
                    If Not CurrentPatient.EMail2Send Then
                        If lbl_URL.Content.ToString = "" Then
                            With lblPatientgegevens
                                If CurrentPatient.EMail_HasBeenSent = "-" Then
                                    Dim iCurrentState As Integer = 0
                                    Try
                                        ' lblAnamnese_Value content that is not numeric gives 0.
                                        ' Only a state from 1 to 4 adds the "no email" remark.
                                        iCurrentState = CInt(lblAnamnese_Value.Content)
                                    Catch ex As Exception
                                        iCurrentState = 0
                                    End Try
                                    If iCurrentState > 0 And iCurrentState < 5 Then
                                        .Content = "Patiënt heeft wél gegevens bij drasatra | dental, maar binnen MeldaVik NU géén e-mail"
                                    End If
                                Else
                                    .Content = String.Format("De laatste e-mail is verstuurd op {0}", CurrentPatient.EMail_HasBeenSent)
                                    If CurrentPatient.EMail = "" Then
                                        Dim iCurrentState As Integer = 0
                                        Try
                                            iCurrentState = CInt(lblAnamnese_Value.Content)
                                        Catch ex As Exception
                                            iCurrentState = 0
                                        End Try
                                        If iCurrentState > 0 And iCurrentState < 5 Then
                                            lbl_StatusPatient.Content = lbl_StatusPatient.Content.ToString & ", maar patiënt heeft nu binnen MeldaVik géén e-mail"
                                        End If
                                    End If
                                End If
                                .Visibility = Visibility.Visible
                            End With
                            With lbl_URL
                                .Content = String.Format("De huidige instelling voor NIET opnieuw verzenden is {0} {1}. Deze instelling is te veranderen of kan worden genegeerd", DelayTimeInMonths.ToString, IIf(DelayTimeInMonths <> 1, "maanden", "maand"))
                                .Visibility = Visibility.Visible
                            End With
                        Else
                            Try
                                Dim strHelper As Date
                                If Date.TryParse(CurrentPatient.AnamneseDatum_Drasatra, strHelper) Then
                                    ' Compare returns a value above 0 when the anamnesis date is
                                    ' later than the cutoff. With a 6-month setting, an anamnesis
                                    ' from two months ago triggers the "not resending" text.
                                    ' Unparseable dates skip the whole block, and any exception is
                                    ' ignored.
                                    If Date.Compare(strHelper, DateAdd(DateInterval.Month, -DelayTimeInMonths, Now)) > 0 Then
                                        With lblPatientgegevens
                                            .Content = String.Format("De huidige instelling voor NIET opnieuw verzenden van e-mail voor de anamnese is {0} {1}. Deze instelling is te veranderen of kan worden genegeerd", DelayTimeInMonths.ToString, IIf(DelayTimeInMonths <> 1, "maanden", "maand"))
                                            .Visibility = Visibility.Visible
                                        End With
                                    End If
                                    If Date.TryParse(CurrentPatient.EMail_HasBeenRecieved, strHelper) Then
                                        If lbl_URL.Content.ToString = "Activatie URL beschikbaar" Then
                                            lbl_URL.Content = lbl_URL.Content.ToString & ". De patiënt heeft nog NIET ingeschreven bij drasatra | dental, maar er is WEL een anamnese ingevuld"
                                        End If
                                        lbl_URL.Content = lbl_URL.Content.ToString & ". De e-mail is verzonden op " & Format(strHelper, "dd/MM/yyyy")
                                        lbl_URL.Visibility = Visibility.Visible
                                    End If
                                End If
                            Catch ex As Exception
                                ' niks
                            End Try
                        End If
                    Else
                        If CurrentPatient.EMailToRecieved() Then
                            Try
                                Dim strHelper As Date
                                If Date.TryParse(CurrentPatient.EMail_HasBeenRecieved, strHelper) Then
                                    ' The resend window here is counted in weeks, using
                                    ' DelayTimeInMonths_EMail with DateInterval.WeekOfYear, and
                                    ' the label wording matches with "weken".
                                    If Date.Compare(strHelper, DateAdd(DateInterval.WeekOfYear, -DelayTimeInMonths_EMail, Now)) > 0 Then
                                        With lblPatientgegevens
                                            .Content = String.Format("De huidige instelling voor NIET opnieuw verzenden van e-mail is {0} {1}. Deze instelling is te veranderen of kan worden genegeerd", DelayTimeInMonths_EMail.ToString, IIf(DelayTimeInMonths_EMail <> 1, "weken", "week"))
                                            .Visibility = Visibility.Visible
                                        End With
                                    End If
                                    lbl_URL.Content = lbl_URL.Content.ToString & ". De e-mail is verzonden op " & Format(strHelper, "dd/MM/yyyy")
                                    lbl_URL.Visibility = Visibility.Visible
                                End If
                            Catch ex As Exception
                                ' niks
                            End Try
                        End If
                    End If

                    lblAsaCurrent_Tekst.Visibility = Visibility.Visible
                    lblAsaCurrent_Value.Visibility = Visibility.Visible
                    lblAsaCurrent_Date.Visibility = Visibility.Visible
                    lblAnamnese_Tekst.Visibility = Visibility.Visible
                    lblAnamnese_Date.Visibility = Visibility.Visible
                    Tab_ShowPatient_Single.Visibility = Visibility.Visible
                    Grid_ShowPatient_Single.Visibility = Visibility.Visible

                    ' The website tab shows whenever the send button is enabled. When the button
                    ' is disabled, it shows only if the patient has a non-empty Token.
                    If btnSendMail.IsEnabled = False Then
                        If CurrentPatient.Token <> "" Then
                            Tab_Website_Patient.Visibility = Visibility.Visible
                            GridWebsite_Patient.Visibility = Visibility.Visible
                        Else
                            Tab_Website_Patient.Visibility = Visibility.Hidden
                            GridWebsite_Patient.Visibility = Visibility.Hidden
                        End If
                    Else
                        Tab_Website_Patient.Visibility = Visibility.Visible
                        GridWebsite_Patient.Visibility = Visibility.Visible
                    End If

                    ' As in list mode, a connection failure replaces the status texts, clears the
                    ' URL and detail labels, and hides the single send button.
                    If blnNoDatabase Then
                        If blnGotNoConnectyData Then
                            lbl_StatusPatient.Content = "De verbinding met de database kan niet worden gemaakt"
                        Else
                            lbl_StatusPatient.Content = "De verbinding met meamadica| dental kan niet worden gemaakt"
                        End If
                        lbl_URL.Content = ""
                        lblPatientgegevens.Content = ""
                        btnSendMail.Visibility = Visibility.Hidden
                    End If

                End If

' Reached from the end of the single view, from list mode's jump, from an empty single read and
' from a connection that was not open.
my_exit:
                lblStartUP.Visibility = Visibility.Hidden

                ' An iOperator_ID of 0 shows the patient grid. Any other operator ID shows
                ' tabControlRalveVio instead.
                If iOperator_ID = 0 Then
                    datagridPatienten.Visibility = Visibility.Visible
                Else
                    tabControlRalveVio.Visibility = Visibility.Visible
                End If

                If m_bOpenFromTabPoint Then
                    ' The rule texts replace the list's own labels only when patients were found and
                    ' the connections worked; otherwise those labels say why the list is empty.
                    If CurrentPatienten.Count > 0 And Not blnNoDatabase Then
                        With lbl_StatusPatient_Exists
                            ' Both texts use today's date moved back by the setting. With
                            ' DelayTimeInMonths 6 and DelayTimeInMonths_EMail 2, they show the
                            ' dates six months and two weeks ago.
                            .Content = String.Format("De maximale geldigheidsduur van de anamnese is {0} {1}, de e-mail wordt verzonden als de anamnese ouder is dan {2}.", DelayTimeInMonths.ToString, IIf(DelayTimeInMonths <> 1, "maanden", "maand"), Format(DateAdd(DateInterval.Month, -DelayTimeInMonths, Now), "dd/MM/yyyy"))
                            .Visibility = Visibility.Visible
                        End With
                        With lbl_InformatieDatum_Exists
                            .Content = String.Format("Alléén als een verstuurde e-mail ouder is dan {0} {1} wordt de e-mail opnieuw verzonden, dus als de e-mail ouder is dan {2}.", DelayTimeInMonths_EMail.ToString, IIf(DelayTimeInMonths_EMail <> 1, "weken", "week"), Format(DateAdd(DateInterval.WeekOfYear, -DelayTimeInMonths_EMail, Now), "dd/MM/yyyy"))
                            .Visibility = Visibility.Visible
                        End With
                        With lbl_URL_Exists
                            .Content = "Afwijken van deze regel kan door al dan niet vinken van de regel."
                            .Visibility = Visibility.Visible
                        End With
                    End If
                    ' List mode hides the start ribbon tab, minimises the ribbon and disables
                    ' cmdExpand, so the list stays the main view.
                    lblSendMail_Serial.Content = "Geselecteerde e-mail verzenden"
                    RibbonTab_Start.Visibility = Visibility.Hidden
                    Ribbon.IsMinimized = True
                    cmdExpand.IsEnabled = False
                End If

            Catch ex As OleDbException
                Dim strError As String = "Patiëntgegevens opvragen... niet geslaagd"
                lblStatusBarAccesstext.Content = strError
                lblStartUP.Content = strError
                lblPatientgegevens.Content = strError
                strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
                ProgressBar.Visibility = Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False
                MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                Exit Sub
            Catch ex As Exception
                Dim strError As String = "Patiëntgegevens opvragen... niet geslaagd"
                lblStatusBarAccesstext.Content = strError
                lblStartUP.Content = strError
                lblPatientgegevens.Content = strError
                strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
                ProgressBar.Visibility = Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False
                MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                Exit Sub
            Finally
                ' Runs on every exit from the patient block, including Exit Sub in the catches and
                ' the jump to my_exit. It closes the live reader, resets the bar, cursor and
                ' colours, and sets the status to "Gereed", replacing any error text shown before.
                If readerPatienten IsNot Nothing Then readerPatienten.Close()
                ProgressBar.Visibility = Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False
                lblStatusBarAccesstext.Content = "Gereed"
                lblPatientgegevens.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
                lblStatusBarAccesstext.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
                Mouse.OverrideCursor = Cursors.Arrow
            End Try


        Catch ex As OleDbException
            ' Catches failures from the count and tariff steps that are not handled by their own
            ' catches, and anything the inner Finally throws.
            Dim strError As String = "Patiëntgegevens opvragen... niet geslaagd"
            lblStatusBarAccesstext.Content = strError
            lblStartUP.Content = strError
            lblPatientgegevens.Content = strError
            strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
            ProgressBar.Visibility = Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            Exit Sub
        Catch ex As Exception
            Dim strError As String = "Patiëntgegevens opvragen... niet geslaagd"
            lblStatusBarAccesstext.Content = strError
            lblStartUP.Content = strError
            lblPatientgegevens.Content = strError
            strError = strError + "." & Environment.NewLine & Environment.NewLine & ex.Message
            ProgressBar.Visibility = Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            MsgBox(strError, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            Exit Sub
        Finally

            ' StatusBar voor diegene wachten
            ProgressBar.Visibility = Visibility.Hidden
            ' Runs last on every path after the connection opened, including the early Exit Sub
            ' calls inside this Try, and it resets the cursor again.
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            elapsedSpan = DateTime.Now - dtStartDirect

            If m_bOpenFromTabPoint Then
                ' Appends " gereed" to the "i / n" counter in list mode. The counter keeps the
                ' last value it was given.
                lblStatusBar_Browser.Content = lblStatusBar_Browser.Content.ToString & " gereed"
            End If
            ' Text in strPatienTimeOut (a retry or an empty read) replaces the status with a red
            ' access-rights message that includes the time spent since dtStartDirect.
            If strPatienTimeOut <> String.Empty Then
                lblPatientgegevens.Content = "Patiëntgegevens opvragen... niet geslaagd"
                lblStatusBarAccesstext.Content = "Controleer de toegangsrechten op de database server. De database Is niet verbonden binnen " & elapsedSpan.ToString("hh':'mm':'ss") & "."
                lblPatientgegevens.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Red)
                lblStatusBarAccesstext.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Red)

            Else
                ' After the inner Finally the status is usually already "Gereed". The suffix is
                ' added only when an exit skipped that block and left other text in the status
                ' bar.
                If lblStatusBarAccesstext.Content.ToString <> "Gereed" Then
                    lblStatusBarAccesstext.Content = lblStatusBarAccesstext.Content.ToString & " gereed"
                End If

                lblPatientgegevens.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
                lblStatusBarAccesstext.Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
            End If
            Mouse.OverrideCursor = Cursors.Arrow

        End Try

    End Sub

End Class
