' Handles the e-mail part of the main window. A per-patient checkbox lets a patient be marked for
' mailing only when their status text is not one of five known blocking reasons. After each click,
' the send button is re-evaluated against the current patient list. SaveMail records a sent e-mail
' by taking the next Treatment ID from the current maximum, then inserting a Treatment row and an
' Item row under that ID. It then overwrites the patient's status with today's date.
' HideScriptErrors uses reflection to reach the WebBrowser's private COM object and set its Silent
' property.
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports QuareTix.MainWindow

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Reads the non-public _axIWebBrowser2 field and sets Silent on the COM object it holds. If
    ''' the field or its value is Nothing, nothing happens, and any exception is ignored.
    ''' </summary>
    Private Sub HideScriptErrors(wb As System.Windows.Controls.WebBrowser, Hide As Boolean)
        Try
            '_axIWebBrowser2 
            Dim objIWebBrowser2 As FieldInfo = GetType(System.Windows.Controls.WebBrowser).GetField("_axIWebBrowser2", BindingFlags.Instance Or BindingFlags.NonPublic)
            If (Not objIWebBrowser2 Is Nothing) Then
                Dim objComWebBrowser = objIWebBrowser2.GetValue(wb)
                If (Not objComWebBrowser Is Nothing) Then
                    ' Late binding is used because the COM object's type is not known at compile
                    ' time, so InvokeMember sets Silent by name.
                    objComWebBrowser.GetType().InvokeMember("Silent", BindingFlags.SetProperty, Nothing, objComWebBrowser, New Object() {Hide})
                End If
            End If
        Catch
        End Try
    End Sub

    Private Sub EMailIsSelected_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim CheckBox As CheckBox = CType(sender, CheckBox)
            Dim Patient As Request.Patient = CType(CheckBox.DataContext, Request.Patient)

            If CheckBox.IsChecked Then
                ' EMail_HasBeenSent holds either a blocking reason or, after SaveMail, a date.
                ' Each known reason shows a message and unticks the box without changing
                ' EMail2Send.
                If Patient.EMail_HasBeenSent = "Patiënt niet akkoord" Then
                    MsgBox("Deze patiënt heeft geen toestemming gegeven om gegevens naar evvivia | dental te sturen of gegevens te ontvangen." & Environment.NewLine &
                           Environment.NewLine &
                           "In MeldaVik kan de toestemming alsnog worden gegeven als 'Status opname'.", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    ' Unticking undoes the user's click, so the box never shows a selection that
                    ' was refused.
                    CheckBox.IsChecked = False
                ElseIf Patient.EMail_HasBeenSent = "Praktijk niet toegevoegd" Then
                    MsgBox("De praktijk heeft geen registratie bij evvivia | dental." & Environment.NewLine &
                           Environment.NewLine &
                           "Controleer het praktijk AGB of neem contact op met evvivia | dental.", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    CheckBox.IsChecked = False
                ElseIf Patient.EMail_HasBeenSent = "Patiënt geen e-mail" Then
                    MsgBox("De patiënt heeft geen e-mail.", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    CheckBox.IsChecked = False
                ElseIf Patient.EMail_HasBeenSent = "Behandelaar niet akkoord" Then
                    MsgBox("De behandelaar heeft geen registratie bij evvivia | dental.", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    CheckBox.IsChecked = False
                ElseIf Patient.EMail_HasBeenSent = "Patiënt niet bekend" Then
                    MsgBox("De patiëntgegevens zijn niet bekend bij evvivia | dental.", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    CheckBox.IsChecked = False
                Else
                    ' Any other value, including a date from an earlier send, lets the patient be
                    ' selected.
                    Patient.EMail2Send = True
                End If
            Else
                Patient.EMail2Send = False
            End If
            ' Runs on every path, so the send button always follows the flags just changed.
            SetMailEnabled()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts from a disabled button and an empty, hidden label. It enables the button if at least
    ''' one current patient is flagged and has EMail_Verzonden equal to "Nee". If an exception
    ''' occurs, the button stays disabled.
    ''' </summary>
    Private Sub SetMailEnabled()
        btnSendMail_Serial.IsEnabled = False
        lblSendMail_Exists.Content = ""
        lblSendMail_Exists.Visibility = Visibility.Hidden

        Try
            For Each Patient As Request.Patient In RalveVioModule.CurrentPatienten
                With Patient
                    If .EMail2Send And .EMail_Verzonden = "Nee" Then
                        btnSendMail_Serial.IsEnabled = True
                        ' One qualifying patient is enough, so the scan stops there.
                        Exit For
                    End If
                End With
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes a Treatment row and an Item row sharing a new ID, then stamps the patient's status
    ''' with today's date. The SQL is built by concatenating values directly into the text.
    ''' </summary>
    Private Sub SaveMail(ActivePatient As Request.Patient)
        Try
            Dim Query As String = String.Empty
            Dim cmd As New OleDbCommand

            '##########################################################################################
            ' Treatment
            '##########################################################################################
            Query = "SELECT MAX(Treatment_ID) AS LastTreatment "
            Query += "FROM Treatment"
            cmd = New OleDbCommand(Query, con)

            Dim NewTreatment As Integer = 0
            ' The state is tested as a bit flag, and the shared connection is opened only if it is
            ' closed. If it still cannot open, the reader is skipped and the later ExecuteNonQuery
            ' raises an error, which the Catch block reports.
            If (cmd.Connection.State And ConnectionState.Open) = 0 Then cmd.Connection.Open()
            If (cmd.Connection.State And ConnectionState.Open) Then
                Using dataReaderFile As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.Default)
                    While dataReaderFile.Read()
                        ' An empty Treatment table gives NULL, and the first ID becomes 1.
                        If Not IsDBNull(dataReaderFile("LastTreatment")) Then NewTreatment = dataReaderFile("LastTreatment")
                    End While
                    ' Example: if MAX is 41, the new ID is 42; if the table is empty, it is 1.
                    NewTreatment = NewTreatment + 1
                    dataReaderFile.Close()
                End Using
            End If

            ' The care professional ID fills all three operator columns, and the last three
            ' columns are set to 0.
            Query = "INSERT INTO Treatment(Treatment_ID, Patient_ID, Operator_ID, InvoicePrivateOnOperator_ID, InvoiceInsuranceOnOperator_ID, TreatmentDate, InvoicePrivate_ID, InvoiceInsurance_ID, Correction )"
            Query += "VALUES ("
            Query &= NewTreatment
            Query += ","
            Query &= ActivePatient.Patient_ID
            Query += ","
            Query &= ActivePatient.CareProfessional_ID
            Query += ","
            Query &= ActivePatient.CareProfessional_ID
            Query += ","
            Query &= ActivePatient.CareProfessional_ID
            Query += ","
            ' The date text depends on the backend. SQL Server gets a fixed month/day/year format;
            ' otherwise, the current culture's short date is used.
            If IsSQLServer = True Then
                Query += "'" & Format(Now, "MM/dd/yyyy") & "'"
            Else
                Query += "'" & Now.ToShortDateString & "'"
            End If
            Query += ","
            Query += "0"
            Query += ","
            Query += "0"
            Query += ","
            Query += "0"
            Query += ")"
            Dim cmd1 As New OleDbCommand(Query, con)
            cmd1.ExecuteNonQuery()

            '##########################################################################################
            ' Item
            '##########################################################################################

            Query = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
            Query += "VALUES ("
            Query &= NewTreatment
            Query += ","
            Query &= 10000000
            Query += ","
            ' A non-empty ReminderUrl (after trimming) selects the new-anamnesis tariff. Nothing
            ' or whitespace, for example "  ", selects the enrolment tariff.
            If ActivePatient.ReminderUrl IsNot Nothing Then
                If ActivePatient.ReminderUrl.Trim <> String.Empty Then
                    Query &= TariffPrivate.EMailVerzonden_NieuweAnamnese
                Else
                    Query &= TariffPrivate.EMailVerzonden_Inschrijven
                End If
            Else
                Query &= TariffPrivate.EMailVerzonden_Inschrijven
            End If
            Query += ","
            Query &= 0
            Query += ","
            Query &= 0
            Query += ","
            Query += "''"
            Query += ")"
            Dim cmd2 As New OleDbCommand(Query, con)
            cmd2.ExecuteNonQuery()

            ' The date is written day/month/year into the status field. EMailIsSelected_Click does
            ' not treat it as a blocking reason, so the patient can be selected again.
            ActivePatient.EMail_HasBeenSent = Format(Now, "dd/MM/yyyy")

        Catch ex As Exception
            ' If the Item insert fails, the Treatment row already written remains. The status bar
            ' shows the short message, and the message box adds the exception text.
            Dim msg As String = "Opslaan van de e-mail datum in MeldaVik niet gelukt"
            lblStatusBarAccesstext.Content = msg
            msg += Environment.NewLine & Environment.NewLine & ex.Message
            MsgBox(msg, vbInformation + vbMsgBoxSetForeground, "MeldaVik")
        End Try
    End Sub

End Class
