' Saves one patient's anamnesis. It compares what the window holds (CurrentPatient,
' CurrentMedicijn, CurrentAllergie, CurrentCovidResult, CurrentAnamneseItems and the m_ anamnesis
' matrices) with what the database already stores. Only the differences are written, as a new
' Treatment with Item, TariffPrivate, AnamnesisMedical and PostIt rows. Three reads come first:
' the newest PostIt texts, the patient's LastModified_AnamnesisMedical and, when an ASA value is
' shown, the newest AnamnesisMedical matrix row per slot. Each kind of difference sets a flag in
' bIsItems, and those flags decide which inserts run. Window fields such as m_dateLastSaved,
' m_dateLastAnamnesis, m_dateLastMisc and m_dateAnamnesisMatrix carry state from one call to the
' next.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Environment
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' ActivePatient supplies Patient_ID and CareProfessional_ID for the Patient read, the Patient
    ''' updates and the new Treatment rows. The PostIt and matrix queries filter on
    ''' CurrentPatient.Patient_ID instead, so both must describe the same patient for the comparison
    ''' and the writes to line up. Results go to the database, the window labels and the m_ fields.
    ''' </summary>
    Private Sub SaveAnamnese(ActivePatient As Request.Patient)
        Dim sSQL As String = String.Empty
        ' The progress bar runs indeterminate for the whole save. Each exit below hides it again
        ' and sets its Width back to 0, whether the exit is a failed read, a no-change return or
        ' the normal end.
        lblPatientgegevens.Content = "Opslaan gegevens..."
        lblStatusBarAccesstext.Content = "Database openen... PostIt opvragen..."
        ProgressBar.Width = 150
        ProgressBar.Visibility = Visibility.Visible
        ProgressBar.Width = 150
        ProgressBar.IsIndeterminate = True
        ' Nine change flags, indexed 0 to 8. As set below: 0 allergy yes/no, 1 the medication,
        ' allergy and COVID-19 lists, 3 medication yes/no, 4 MTI, 5 the item written in place of
        ' the anamnesis rows, 6 PostIt texts, 7 matrix rows, 8 the ASA item. The no-change checks
        ' scan the whole array, so a new kind of change needs its own index here.
        Dim bIsItems(8) As Boolean
        Dim lIndex As Integer
        ' One text per PostIt element 34 to 39, at index Element - 34. The value "***" marks an
        ' element that needs no new row. Anything else, including "", is inserted.
        Dim sItems(5) As String
        ' Base for the ASA item's TariffPrivate_ID. The matrix reader adds the label's ASA value
        ' to it, and the ASA matrix insert below sets it to 5800 plus that value.
        Dim lAnamneseValue As Integer = 5800
        Dim dateLastModified As Date
        Dim dateAnamnese As Date
        Dim dateAnamneseMeldaVik(,,) As Date
        Dim lAnamneseMeldaVik() As Integer
        Dim iIndexA As Integer
        Dim iIndexB As Integer
        ' Matrix values to insert for the new treatment, one per slot 0 to 239. The comparison
        ' pass fills it, and only entries above 0 are written, so 0 means no row.
        Dim lAnamnese(239) As Integer
        Dim lRecordA As Integer
        Dim cmd As OleDbCommand
        Dim TreatmentDate As Date

        Try
            ' dateAnamnese falls back to now when AnamneseDatum_Drasatra is not a date or cannot
            ' be read.
            If Not (Date.TryParse(CurrentPatient.AnamneseDatum_Drasatra, dateAnamnese)) Then
                dateAnamnese = Now()
            End If
        Catch ex As Exception
            dateAnamnese = Now()
        End Try
        ' Joins PostIt to the patient's non-correction treatments for elements 34 to 39. The sort
        ' is newest treatment first, then by element, then by PostIt_ID descending. That puts the
        ' newest row of each element ahead of its older rows, which the reader loop depends on.
        sSQL = "SELECT "
        sSQL = sSQL & "Treatment.Treatment_ID, "
        sSQL = sSQL & "Treatment.TreatmentDate, "
        sSQL = sSQL & "Treatment.Patient_ID, "
        sSQL = sSQL & "PostIt.Treatment_ID, "
        sSQL = sSQL & "PostIt.Element, "
        sSQL = sSQL & "PostIt.RichText, "
        sSQL = sSQL & "PostIt.PostIt_ID "
        sSQL = sSQL & "FROM PostIt, Treatment "
        sSQL = sSQL & "WHERE PostIt.Treatment_ID = Treatment.Treatment_ID "
        sSQL = sSQL & "AND Treatment.Patient_ID = ? "
        sSQL = sSQL & "AND Treatment.Correction = 0 "
        sSQL = sSQL & "AND PostIt.Element > 33 AND PostIt.Element < 40 "
        sSQL = sSQL & "ORDER BY Treatment.TreatmentDate DESC, PostIt.Element ASC, PostIt.PostIt_ID DESC "
        cmd = New OleDbCommand(sSQL _
                               , con)
        ' OleDb binds "?" placeholders by position, not by name. The order of the AddWithValue
        ' calls must therefore match the order of the placeholders in the text.
        cmd.Parameters.AddWithValue("?", CurrentPatient.Patient_ID)
        Try
            ' ConnectionState is a flag set. Masking it with Open gives 0 while the connection is
            ' closed, and 0 compares equal to False, so Open is called only in that case.
            If (cmd.Connection.State And ConnectionState.Open) = False Then cmd.Connection.Open()
            Dim dr As OleDbDataReader
            dr = cmd.ExecuteReader(CommandBehavior.Default)
            Dim iItem As Integer = 0
            ' Each element is pre-filled with "***". The reader can then tell an element that has
            ' had no row yet from one whose newest text is empty.
            For lIndex = 0 To 5
                sItems(lIndex) = "***"
            Next
            While dr.Read = True
                ' The WHERE clause keeps Element between 34 and 39, so iItem lands in 0..5.
                ' Example: Element 37 maps to index 3, which the comparison below pairs with
                ' PostIt_Probleem37.
                iItem = CInt(dr("Element")) - 34
                ' Only the first row seen per element is kept, and because of the sort it is the
                ' newest. Example: element 35 with rows in two treatments keeps the later
                ' treatment's text and ignores the earlier one.
                If sItems(iItem).Trim = "***" Then
                    sItems(iItem) = dr("RichText").ToString.Trim
                End If
            End While
            ' Turns each slot into the text to write, and an element with no row counts as "". If
            ' the newest stored text differs from the trimmed CurrentPatient value, that value is
            ' kept and flag 6 set. If they are equal, the slot goes back to "***" and nothing is
            ' written. Example: stored "x" with current "" gives "" and a new row, while stored ""
            ' with current "" gives "***".
            For lIndex = 0 To 5
                If sItems(lIndex) = "***" Then sItems(lIndex) = ""
                Select Case lIndex
                    Case 0
                        If sItems(lIndex) <> CurrentPatient.PostIt_Klacht34.Trim Then
                            sItems(lIndex) = CurrentPatient.PostIt_Klacht34.Trim
                            bIsItems(6) = True
                        Else
                            sItems(lIndex) = "***"
                        End If
                    Case 1
                        If sItems(lIndex) <> CurrentPatient.PostIt_Complicatie35.Trim Then
                            sItems(lIndex) = CurrentPatient.PostIt_Complicatie35.Trim
                            bIsItems(6) = True
                        Else
                            sItems(lIndex) = "***"
                        End If
                    Case 2
                        If sItems(lIndex) <> CurrentPatient.PostIt_Behandelaar36.Trim Then
                            sItems(lIndex) = CurrentPatient.PostIt_Behandelaar36.Trim
                            bIsItems(6) = True
                        Else
                            sItems(lIndex) = "***"
                        End If
                    Case 3
                        If sItems(lIndex) <> CurrentPatient.PostIt_Probleem37.Trim Then
                            sItems(lIndex) = CurrentPatient.PostIt_Probleem37.Trim
                            bIsItems(6) = True
                        Else
                            sItems(lIndex) = "***"
                        End If
                    Case 4
                        If sItems(lIndex) <> CurrentPatient.PostIt_Medicijn38.Trim Then
                            sItems(lIndex) = CurrentPatient.PostIt_Medicijn38.Trim
                            bIsItems(6) = True
                        Else
                            sItems(lIndex) = "***"
                        End If
                    Case 5
                        If sItems(lIndex) <> CurrentPatient.PostIt_NietGevraagd39.Trim Then
                            sItems(lIndex) = CurrentPatient.PostIt_NietGevraagd39.Trim
                            bIsItems(6) = True
                        Else
                            sItems(lIndex) = "***"
                        End If
                End Select
            Next
            dr.Close()
        Catch exDb As OleDbException
            ' A failure here ends the save before any row is written, and the UI is put back to
            ' idle.
            Dim sMsg As String = "PostIt opvragen: de MeldaVik database met PostIt kan niet worden geopend"
            lblStatusBarAccesstext.Content = sMsg
            lblClickFirst.Content = sMsg
            lblPatientgegevens.Content = "<error>" & sMsg
            lblPatientgegevens.Visibility = Visibility.Visible
            sMsg = sMsg & "." & NewLine & NewLine & exDb.Message
            ProgressBar.Visibility = Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            MsgBox(sMsg, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            Exit Sub
        Catch ex As Exception
            Dim sMsg As String = "PostIt opvragen: de MeldaVik database met PostIt kan niet worden geopend"
            lblStatusBarAccesstext.Content = sMsg
            lblPatientgegevens.Content = "<error>" & sMsg
            lblPatientgegevens.Visibility = Visibility.Visible
            lblClickFirst.Content = sMsg
            sMsg = sMsg & "." & NewLine & NewLine & ex.Message
            ProgressBar.Visibility = Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            MsgBox(sMsg, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            Exit Sub
        End Try
        ' Reads the patient's row only for LastModified_AnamnesisMedical. That value decides
        ' whether a repeated save with no changes may return early. When no ASA value is shown, it
        ' also decides which date goes back into that column at the end.
        sSQL = "SELECT "
        sSQL = sSQL & "Patient_ID, "
        sSQL = sSQL & "DetailsAnamnesisSocial, "
        sSQL = sSQL & "LastModified_AnamnesisMedical "
        sSQL = sSQL & "FROM Patient "
        sSQL = sSQL & "WHERE Patient.Patient_ID = ?"
        cmd = New OleDbCommand(sSQL _
                               , con)
        cmd.Parameters.AddWithValue("?", ActivePatient.Patient_ID)
        Try
            If (cmd.Connection.State And ConnectionState.Open) = False Then cmd.Connection.Open()
            Dim dr As OleDbDataReader
            dr = cmd.ExecuteReader(CommandBehavior.Default)
            Try
                While dr.Read = True
                    ' The last row read wins. If the column is NULL, converting DBNull to Date
                    ' throws and the empty Catch swallows it, so dateLastModified keeps the
                    ' default Date value.
                    dateLastModified = dr("LastModified_AnamnesisMedical")
                End While
            Catch ex As Exception
            End Try
            dr.Close()
        Catch exDb As OleDbException
            Dim sMsg As String = "Laatste anamnese wijziging opvragen: de MeldaVik database met patiënt kan niet worden geopend"
            lblStatusBarAccesstext.Content = sMsg
            lblClickFirst.Content = sMsg
            lblPatientgegevens.Content = "<error>" & sMsg
            lblPatientgegevens.Visibility = Visibility.Visible
            sMsg = sMsg & "." & NewLine & NewLine & exDb.Message
            ProgressBar.Visibility = Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            MsgBox(sMsg, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            Exit Sub
        Catch ex As Exception
            Dim sMsg As String = "Laatste anamnese wijziging opvragen: de MeldaVik database met patiënt kan niet worden geopend"
            lblStatusBarAccesstext.Content = sMsg
            lblPatientgegevens.Content = "<error>" & sMsg
            lblPatientgegevens.Visibility = Visibility.Visible
            lblClickFirst.Content = sMsg
            sMsg = sMsg & "." & NewLine & NewLine & ex.Message
            ProgressBar.Visibility = Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            MsgBox(sMsg, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
            Exit Sub
        End Try
        ' The matrix part runs only when the ASA label is not blank. When it is skipped, lAnamnese
        ' stays all zeros and flag 7 stays off, so the comparison writes no AnamnesisMedical rows,
        ' and the reader cannot set flag 8.
        If (lblAnamnese_Value.Content.ToString.Trim <> "") Then
            lblStatusBarAccesstext.Content = "Database openen... Anamnesevragen verzamelen..."
            ProgressBar.Width = 150
            ProgressBar.Visibility = Visibility.Visible
            ProgressBar.Width = 150
            ProgressBar.IsIndeterminate = True
            sSQL = "SELECT "
            sSQL = sSQL & "Treatment.Treatment_ID, "
            sSQL = sSQL & "Treatment.TreatmentDate, "
            sSQL = sSQL & "Treatment.Patient_ID, "
            sSQL = sSQL & "AnamnesisMedical.Treatment_ID, "
            sSQL = sSQL & "AnamnesisMedical.Matrix, "
            sSQL = sSQL & "AnamnesisMedical_ID "
            sSQL = sSQL & "FROM AnamnesisMedical, Treatment "
            sSQL = sSQL & "WHERE AnamnesisMedical.Treatment_ID = Treatment.Treatment_ID "
            sSQL = sSQL & "AND Treatment.Patient_ID = ? "
            sSQL = sSQL & "AND Treatment.Correction = 0 "
            ' Limits the rows to treatments dated today or earlier. The date goes into the text as
            ' a literal formatted MM/dd/yyyy: quoted for SQL Server, between # signs for the other
            ' engine.
            If IsSQLServer Then
                sSQL = sSQL & " AND Treatment.TreatmentDate <= '" & Strings.Format(Now(), "MM/dd/yyyy") & "' "
            Else
                sSQL = sSQL & " AND Treatment.TreatmentDate <= #" & Strings.Format(Now(), "MM/dd/yyyy") & "# "
            End If
            sSQL = sSQL & "ORDER BY Treatment.TreatmentDate DESC, AnamnesisMedical.AnamnesisMedical_ID DESC"
            cmd = New OleDbCommand(sSQL _
                                   , con)
            cmd.Parameters.AddWithValue("?", CurrentPatient.Patient_ID)

            ' ReDim without Preserve gives fresh arrays of 240 zeros, so values from an earlier
            ' save do not carry into this comparison.
            ReDim m_lAnamnesisMatrix_MeldaVik(239)
            ReDim lAnamneseMeldaVik(239)
            ' The loop takes its bounds from m_lAnamnesisMatrix_Drasatra but also indexes
            ' m_iAnamnesisMatrix and the freshly sized 0..239 array. All three must share a range
            ' inside 0..239.
            For iIndexA = LBound(m_lAnamnesisMatrix_Drasatra) To UBound(m_lAnamnesisMatrix_Drasatra)
                ' Seeds the MeldaVik matrix for slots whose m_iAnamnesisMatrix entry has both its
                ' 100000 digit and its 10000 digit set. The seed is 100000 plus a matrix value
                ' built from that entry: group from the millions, B from the last two digits minus
                ' 3, A from the hundreds digit. Example: 1110507 gives 10000 + 4*100 + 5 = 10405,
                ' stored as 110405. The 100000 part is stripped with Mod 100000 before such a
                ' value is inserted.
                If (m_iAnamnesisMatrix(iIndexA) Mod 1000000) \ 100000 > 0 Then
                    If (m_iAnamnesisMatrix(iIndexA) Mod 100000) \ 10000 > 0 Then
                        m_lAnamnesisMatrix_MeldaVik(iIndexA) = 100000 + ((m_iAnamnesisMatrix(iIndexA) \ 1000000) * 10000 + ((m_iAnamnesisMatrix(iIndexA) Mod 10000) Mod 100 - 3) * 100 + (m_iAnamnesisMatrix(iIndexA) Mod 10000) \ 100)
                    End If
                End If
            Next
            ReDim dateAnamneseMeldaVik(2, 40, 78)
            ' Holds the matrix reader so the Finally below can close it after a failed row.
            Dim drMatrix As OleDbDataReader = Nothing
            Try
                If (cmd.Connection.State And ConnectionState.Open) = False Then cmd.Connection.Open()
                Dim dr As OleDbDataReader
                dr = cmd.ExecuteReader(CommandBehavior.Default)
                drMatrix = dr
                Dim lAnamneseMatrix_DateRecord(239) As Integer
                Dim Anamnese As Integer
                Dim iMatrixA As Integer = 0
                Dim iMatrixB As Integer = 0
                Dim iMatrixGroup As Integer = 0
                Dim iSlot As Integer = 0
                Dim iCurrentIndex As Integer
                ' Rows come newest treatment first. A slot is overwritten only when its date in
                ' m_dateAnamnesisMatrix is older than the row's date, so the first row per slot
                ' wins. That array is a window field that is not cleared here, so dates kept from
                ' an earlier call also block older rows.
                While dr.Read = True
                    ' A NULL in TreatmentDate, AnamnesisMedical_ID or Matrix makes the implicit
                    ' conversion throw. The save then ends through the Catch blocks below.
                    TreatmentDate = dr("TreatmentDate")
                    lRecordA = dr("AnamnesisMedical_ID")
                    Anamnese = dr("Matrix")
                    ' Splits Matrix into group (ten-thousands and up), B (the hundreds pair) and A
                    ' (the last two digits). Example: 23145 gives group 2, B 31, A 45.
                    iMatrixB = (Anamnese Mod 10000) \ 100
                    iMatrixA = Anamnese Mod 10000 Mod 100
                    iMatrixGroup = Anamnese \ 10000
                    iSlot = 0
                    ' Rows outside group 0..2, A 0..40 or B 0..78 are skipped. These are the same
                    ' bounds as dateAnamneseMeldaVik.
                    If iMatrixGroup > 2 Or iMatrixGroup < 0 Then
                        ' do nothing
                    ElseIf iMatrixA > 40 Or iMatrixA < 0 Then
                        ' do nothing
                    ElseIf iMatrixB > 78 Or iMatrixB < 0 Then
                        ' do nothing
                    ElseIf iMatrixB = 2 Then
                        ' In group 1, a row with B equal to 2 and A below 5 is an ASA row. Slot
                        ' 235 records its date. When 5 - A differs from the shown ASA value, slot
                        ' 235 + ASA gets group*10000 + 200 + (5 - ASA) and flag 8 is set. Example:
                        ' stored A 2 (ASA 3) while the label shows 2 gives 3 ≠ 2, so slot 237 gets
                        ' 10203 and lAnamneseValue becomes 5802. A label above 4 points past slot
                        ' 239.
                        If iMatrixGroup = 1 And iMatrixA < 5 Then
                            iSlot = 235
                            If m_dateAnamnesisMatrix(iSlot) < TreatmentDate Then
                                Dim iAnamnese As Integer = 1
                                Try
                                    ' The ASA label is read once per such row. Content that does
                                    ' not convert to Integer falls back to 1.
                                    iAnamnese = lblAnamnese_Value.Content
                                Catch ex As Exception
                                    iAnamnese = 1
                                End Try
                                m_dateAnamnesisMatrix(iSlot) = TreatmentDate
                                lAnamneseMatrix_DateRecord(iSlot) = lRecordA
                                If (5 - iMatrixA <> iAnamnese) Then
                                    iSlot = iSlot + iAnamnese
                                    m_lAnamnesisMatrix_MeldaVik(iSlot) = iMatrixGroup * 10000 + iMatrixB * 100 + (5 - iAnamnese)
                                    m_dateAnamnesisMatrix(iSlot) = TreatmentDate
                                    lAnamneseMatrix_DateRecord(iSlot) = lRecordA
                                    bIsItems(8) = True
                                    lAnamneseValue = lAnamneseValue + iAnamnese
                                End If
                            End If
                        End If
                    Else
                        ' Rows with A above 37 and B above 52 share one slot: slot 2 for group 2,
                        ' slot 122 for the other groups. The value stored is group*10000 + 5600 +
                        ' A, or 0 when B is 56, the only B in 53..78 with B Mod 26 equal to 4.
                        ' Example: group 1, A 39, B 60 puts 15639 in slot 122. A slot already
                        ' holding a negative value keeps it.
                        If iMatrixA > 37 And iMatrixB > 52 Then
                            If iMatrixGroup = 2 Then
                                iSlot = 2
                                If m_lAnamnesisMatrix_MeldaVik(iSlot) >= 0 Then
                                    If m_dateAnamnesisMatrix(iSlot) < TreatmentDate Then
                                        If iMatrixB Mod 26 <> 4 Then
                                            m_lAnamnesisMatrix_MeldaVik(iSlot) = iMatrixGroup * 10000 + 5600 + iMatrixA
                                        Else
                                            m_lAnamnesisMatrix_MeldaVik(iSlot) = 0
                                        End If
                                    End If
                                End If
                            Else
                                iSlot = 122
                                If m_lAnamnesisMatrix_MeldaVik(iSlot) >= 0 Then
                                    If m_dateAnamnesisMatrix(iSlot) < TreatmentDate Then
                                        If iMatrixB Mod 26 <> 4 Then
                                            m_lAnamnesisMatrix_MeldaVik(iSlot) = iMatrixGroup * 10000 + 5600 + iMatrixA
                                        Else
                                            m_lAnamnesisMatrix_MeldaVik(iSlot) = 0
                                        End If
                                    End If
                                End If
                            End If
                            ' The chosen slot's date and record are set even when the checks above
                            ' left its value unchanged.
                            lAnamneseMatrix_DateRecord(iSlot) = lRecordA
                            m_dateAnamnesisMatrix(iSlot) = TreatmentDate
                        Else
                            ' Every other row is keyed by group, A and the first B of its 26-wide
                            ' block (4, 30 or 56). Example: group 1, A 7, B 31 gives (30 \ 26)*26
                            ' + 4 = 30, so the key is 1000730. The result of
                            ' GetOrdinalNumberMeldaVik is used as the slot index.
                            iCurrentIndex = iMatrixGroup * 1000000 + iMatrixA * 100 + (((iMatrixB - 1) \ 26) * 26 + 4)
                            iSlot = GetOrdinalNumberMeldaVik(iCurrentIndex)
                            ' Every other row keeps its raw Matrix value in the slot returned for
                            ' its block key. As elsewhere, this happens only when the row is newer
                            ' than what the slot already holds.
                            If m_dateAnamnesisMatrix(iSlot) < TreatmentDate Then
                                m_lAnamnesisMatrix_MeldaVik(iSlot) = Anamnese
                                lAnamneseMatrix_DateRecord(iSlot) = lRecordA
                                m_dateAnamnesisMatrix(iSlot) = TreatmentDate
                            End If
                        End If
                    End If
                End While
                ' Second pass: builds lAnamnese by comparing m_lAnamnesisMatrix_Drasatra with the
                ' MeldaVik values just read. iIndexA is advanced by hand because a group head can
                ' consume its whole group in the inner loop. A positive Drasatra value that
                ' differs is taken as it is. A non-positive Drasatra value can let a stored
                ' MeldaVik value be written back in a changed form, as described at each branch.
                dr.Close()
                iMatrixB = 0
                iIndexA = LBound(m_lAnamnesisMatrix_Drasatra)
                iIndexB = UBound(m_lAnamnesisMatrix_Drasatra)
                Do While iIndexA <= iIndexB
                    ' Hoofdcondities
                    If (m_iAnamnesisMatrix(iIndexA) Mod 1000000) \ 100000 > 0 Then
                        ' Subcondities
                        If (m_iAnamnesisMatrix(iIndexA) Mod 100000) \ 10000 > 0 Then
                            ' The group head is compared even when the incoming value is 0. Such a
                            ' 0 still sets flag 7, but it adds no row, because
                            ' only positive values are inserted.
                            If m_lAnamnesisMatrix_Drasatra(iIndexA) <> m_lAnamnesisMatrix_MeldaVik(iIndexA) Then
                                lAnamnese(iIndexA) = m_lAnamnesisMatrix_Drasatra(iIndexA)
                                bIsItems(7) = True
                            End If
                            ' The inner loop walks the entries after the head. It stops at the
                            ' next entry whose 100000 digit is set, which the outer loop then
                            ' treats as a new head.
                            iIndexA = iIndexA + 1
                            Do While (m_iAnamnesisMatrix(iIndexA) Mod 1000000) \ 100000 <= 0
                                If (m_iAnamnesisMatrix(iIndexA) Mod 100000) \ 10000 > 0 Then
                                    If m_lAnamnesisMatrix_Drasatra(iIndexA) > 0 Then
                                        If m_lAnamnesisMatrix_Drasatra(iIndexA) <> m_lAnamnesisMatrix_MeldaVik(iIndexA) Then
                                            lAnamnese(iIndexA) = m_lAnamnesisMatrix_Drasatra(iIndexA)
                                            bIsItems(7) = True
                                        End If
                                    Else
                                        If m_lAnamnesisMatrix_MeldaVik(iIndexA) > 0 Then
                                            ' Inside a group, take an entry with no positive
                                            ' Drasatra value whose stored MeldaVik B is the first
                                            ' of its 26-wide block (4, 30 or 56). It is written
                                            ' back with B lowered by 3. Example: stored 110405
                                            ' reads as group 1, B 4, A 5 and becomes 10105. Other
                                            ' stored values in the group produce no row.
                                            iMatrixB = (m_lAnamnesisMatrix_MeldaVik(iIndexA) Mod 100000 Mod 10000) \ 100
                                            If iMatrixB Mod 26 = 4 Then
                                                iMatrixA = m_lAnamnesisMatrix_MeldaVik(iIndexA) Mod 100000 Mod 10000 Mod 100
                                                iMatrixGroup = (m_lAnamnesisMatrix_MeldaVik(iIndexA) Mod 100000) \ 10000
                                                lAnamnese(iIndexA) = iMatrixGroup * 10000 + (iMatrixB - 3) * 100 + iMatrixA
                                                bIsItems(7) = True
                                            End If
                                        End If
                                    End If
                                End If
                                ' The last four slots of the range (236 to 239 with bounds 0..239)
                                ' end the walk. The first of them that holds a positive MeldaVik
                                ' value is written with its 100000 part stripped. iIndexA then
                                ' jumps past the end, so the outer loop stops as well.
                                If iIndexA > iIndexB - 4 Then
                                    If m_lAnamnesisMatrix_MeldaVik(iIndexA) > 0 Then
                                        lAnamnese(iIndexA) = m_lAnamnesisMatrix_MeldaVik(iIndexA) Mod 100000
                                        bIsItems(7) = True
                                        iIndexA = iIndexB + 1
                                        Exit Do
                                    End If
                                End If
                                iIndexA = iIndexA + 1
                                If iIndexA > iIndexB Then
                                    Exit Do
                                End If
                            Loop
                        Else
                            ' Entries outside a head's group: a positive Drasatra value that
                            ' differs is taken. Otherwise a positive stored value is written back
                            ' with Mod 100000, which strips the 100000 added by the seeding loop.
                            ' Example: 110405 becomes 10405.
                            If m_lAnamnesisMatrix_Drasatra(iIndexA) > 0 Then
                                If m_lAnamnesisMatrix_Drasatra(iIndexA) <> m_lAnamnesisMatrix_MeldaVik(iIndexA) Then
                                    lAnamnese(iIndexA) = m_lAnamnesisMatrix_Drasatra(iIndexA)
                                    bIsItems(7) = True
                                End If
                            Else
                                If m_lAnamnesisMatrix_MeldaVik(iIndexA) > 0 Then
                                    lAnamnese(iIndexA) = m_lAnamnesisMatrix_MeldaVik(iIndexA) Mod 100000
                                    bIsItems(7) = True
                                End If
                            End If
                            iIndexA = iIndexA + 1
                        End If
                    Else
                        ' The same rule applies to entries that are not group heads and were not
                        ' consumed by a head's inner loop.
                        If m_lAnamnesisMatrix_Drasatra(iIndexA) > 0 Then
                            If m_lAnamnesisMatrix_Drasatra(iIndexA) <> m_lAnamnesisMatrix_MeldaVik(iIndexA) Then
                                lAnamnese(iIndexA) = m_lAnamnesisMatrix_Drasatra(iIndexA)
                                bIsItems(7) = True
                            End If
                        Else
                            If m_lAnamnesisMatrix_MeldaVik(iIndexA) > 0 Then
                                lAnamnese(iIndexA) = m_lAnamnesisMatrix_MeldaVik(iIndexA) Mod 100000
                                bIsItems(7) = True
                            End If
                        End If
                        iIndexA = iIndexA + 1
                    End If
                Loop
            Catch exDb As OleDbException
                Dim sMsg As String = "Anamnese opvragen: de MeldaVik database met Anamnesevragen kan niet worden geopend"
                lblStatusBarAccesstext.Content = sMsg
                lblClickFirst.Content = sMsg
                lblPatientgegevens.Content = "<error>" & sMsg
                lblPatientgegevens.Visibility = Visibility.Visible
                sMsg = sMsg & "." & NewLine & NewLine & exDb.Message
                ProgressBar.Visibility = Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False
                MsgBox(sMsg, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                Exit Sub
            Catch ex As Exception
                Dim sMsg As String = "Anamnes opvragen: de MeldaVik database met Anamnesevragen kan niet worden geopend"
                lblStatusBarAccesstext.Content = sMsg
                lblPatientgegevens.Content = "<error>" & sMsg
                lblPatientgegevens.Visibility = Visibility.Visible
                lblClickFirst.Content = sMsg
                sMsg = sMsg & "." & NewLine & NewLine & ex.Message
                ProgressBar.Visibility = Visibility.Hidden
                ProgressBar.Width = 0
                ProgressBar.IsIndeterminate = False
                MsgBox(sMsg, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                Exit Sub
            Finally
                If drMatrix IsNot Nothing Then drMatrix.Close()
            End Try
        End If
        ' From here on the statements run one by one on con. An exception anywhere below shows a
        ' message and leaves the rows already inserted in place, and the Finally then resets the
        ' bar and the status bar.
        Try
            ' 1/1/1900 together with ID 0 stands for "no such item in the history". The string is
            ' converted with the current culture, but day and month are both 1, so the result is
            ' the same either way.
            Dim dateABehandelingEerste As Date = "1/1/1900"         ' Eerste Koster Behandeling Drasatra
            Dim dateABehandellingExtra As Date = "1/1/1900"         ' Extra Koster Behandeling Drasatra
            Dim iAbehandelingEerste As Integer = 0                  ' Koster Behandeling Eerste Drasatra ID
            Dim iAbehandelingExtra As Integer = 0                   ' Koster Behandeling Extra Drasatra ID
            Dim colBehandeling As IEnumerable(Of Request.Behandeling)
            ' Picks the newest history item with tariff Allergie_Nee, and below that the newest
            ' with Allergie_Ja. Each gives its treatment date and Treatment_ID, and ties on date
            ' go to the higher Treatment_ID.
            colBehandeling =
                CurrentHistorie.Behandelingen.Where(
                    Function(p) p.Item_TariffPrivate_ID = TariffPrivate.Allergie_Nee).OrderByDescending(Function(p) p.Treatment_TreatmentDate).ThenByDescending(Function(p) p.Treatment_Treatment_ID)
            If colBehandeling.Count > 0 Then
                dateABehandelingEerste = colBehandeling.First.Treatment_TreatmentDate
                iAbehandelingEerste = colBehandeling.First.Treatment_Treatment_ID
            Else
                dateABehandelingEerste = "1/1/1900"
                iAbehandelingEerste = 0
            End If
            colBehandeling =
                CurrentHistorie.Behandelingen.Where(
                    Function(p) p.Item_TariffPrivate_ID = TariffPrivate.Allergie_Ja).OrderByDescending(Function(p) p.Treatment_TreatmentDate).ThenByDescending(Function(p) p.Treatment_Treatment_ID)
            If colBehandeling.Count > 0 Then
                dateABehandellingExtra = colBehandeling.First.Treatment_TreatmentDate
                iAbehandelingExtra = colBehandeling.First.Treatment_Treatment_ID
            Else
                dateABehandellingExtra = "1/1/1900"
                iAbehandelingExtra = 0
            End If

            Dim lAllergie As Integer = 0
            ' A label reading Allergie_NietBepaald leaves lAllergie at 0 and flag 0 off, so no
            ' allergy item is written.
            If lbl_Allergie.Content.ToString <> Allergie_NietBepaald Then
                Dim lAllergieCurrent As Integer = 0
                If lbl_Allergie.Content.ToString = Allergie_Ja Then
                    lAllergieCurrent = TariffPrivate.Allergie_Ja
                ElseIf lbl_Allergie.Content.ToString = Allergie_Nee Then
                    lAllergieCurrent = TariffPrivate.Allergie_Nee
                Else
                    lAllergieCurrent = 0
                End If
                ' Equal IDs occur when neither item exists (both 0) or both sit in one treatment;
                ' then the label's value is written as it is. Otherwise a Ja item in a
                ' higher-numbered treatment keeps Ja. When the Nee item is in the higher
                ' treatment, the label wins only if the dates agree with it; otherwise Nee stays.
                ' Example: Nee in treatment 120 with the later date, Ja in 95, label Nee: the
                ' result equals the label and nothing is written.
                If iAbehandelingEerste = iAbehandelingExtra Then
                    lAllergie = lAllergieCurrent
                    bIsItems(0) = True
                Else
                    If iAbehandelingEerste < iAbehandelingExtra Then
                        lAllergie = TariffPrivate.Allergie_Ja
                    Else
                        If dateABehandelingEerste > dateABehandellingExtra And lbl_Allergie.Content.ToString = Allergie_Ja Then
                            lAllergie = TariffPrivate.Allergie_Ja
                            bIsItems(0) = True
                        Else
                            If dateABehandellingExtra > dateABehandelingEerste And lbl_Allergie.Content.ToString = Allergie_Nee Then
                                lAllergie = TariffPrivate.Allergie_Nee
                                bIsItems(0) = True
                            Else
                                lAllergie = TariffPrivate.Allergie_Nee
                            End If
                        End If
                    End If
                    If lAllergieCurrent <> lAllergie Then bIsItems(0) = True
                End If
            End If

            ' lMedicatie counts the current medications. The yes/no check below compares it with
            ' the count stored in the last Medicatie item.
            Dim lMedicatie As Integer = 0
            Dim lAllergieAmountInsurance As Integer = 0
            Dim lCovidAmountInsurance As Integer = 0
            ' Lists whose name ends in MeldaVik hold tariffs not yet in Tarief, and each entry
            ' gets a TariffPrivate row and an Item row. tariefMedicijnenDrasatra, tariefAllergie
            ' and tariefCovidDrasatra hold existing tariffs and get only an Item row.
            Dim tariefMedicijnen As New List(Of Request.Tarief)
            Dim tariefMedicijnenDrasatra As New List(Of Request.Tarief)
            Dim tariefMedicijnenMeldaVik As New List(Of Request.Tarief)
            Dim tariefAllergie As New List(Of Request.Tarief)
            Dim tariefAllergieDrasatra As New List(Of Request.Tarief)
            Dim tariefAllergieMeldaVik As New List(Of Request.Tarief)
            Dim tariefCovidDrasatra As New List(Of Request.Tarief)
            Dim tariefCovidMeldaVik As New List(Of Request.Tarief)
            If CurrentMedicijn.Count > 0 Then
                ' Eerst het medicijn tabel gegevens doorlopen die in ralvevio zijn bijgewerkt.
                ' Een medicijn met een bestaand tarief wordt als behandeling toegevoegd als het in de historie
                ' nog niet voorkomt of gewijzigd is; een nieuw medicijn krijgt een nieuw tarief.
                Dim lMedicationIndex As Integer = 0
                ' Each current medication is matched by name against the prescription tariffs in
                ' Tarief. The outcome is one of three: an existing tariff, re-added only when
                ' needed; a new tariff ID; or the capped ID when the range is full.
                For Each oMed As Request.Medicijn In CurrentMedicijn
                    lMedicatie = lMedicatie + 1
                    Dim bIsFound As Boolean = False
                    Dim lTariefValue As Integer = TariffPrivate.Recept_Start
                    Dim oTariefMedication As New Request.Tarief
                    Dim sDescription As String = String.Empty
                    ' When no name matches, lTariefValue ends on the last in-range tariff met in
                    ' Tarief, and new IDs count up from it. For example, a last tariff of 1100042 and
                    ' two new names give 1100043 and 1100044. This relies on Tarief listing the range
                    ' in ascending order.
                    For Each tarief In CurrentTarieven.Tarief
                        If tarief.TariffPrivate_ID > TariffPrivate.Recept_Start And tarief.TariffPrivate_ID < TariffPrivate.Recept_End Then
                            lTariefValue = tarief.TariffPrivate_ID
                            ' The TariffPrivate insert below writes apostrophes as "**" and cuts
                            ' descriptions to 60 characters. So both sides turn "**" back into an
                            ' apostrophe, and the current name is cut to 60, before they are
                            ' compared. Example: "o**brien" in Tarief matches a current name
                            ' "O'Brien".
                            sDescription = Strings.Replace(oMed.Name.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary)
                            If sDescription.Length > 60 Then sDescription = Strings.Mid(sDescription, 1, 60)
                            If Strings.Replace(tarief.Description_Dutch.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary) = sDescription.Trim Then
                                bIsFound = True
                                oTariefMedication.Abbreviation_Dutch = oMed.GenericName.Trim
                                oTariefMedication.Description_Dutch = oMed.Name.Trim
                                oTariefMedication.Dosage = oMed.Dosage
                                oTariefMedication.TariffPrivate_ID = lTariefValue
                                Exit For
                            End If
                        End If
                    Next
                    ' From 1199998 upward the range counts as full: the entry gets ID 1199998 and
                    ' goes to tariefMedicijnen.
                    If lTariefValue > 1199997 Then
                        oTariefMedication.TariffPrivate_ID = 1199998
                        tariefMedicijnen.Add(oTariefMedication)
                        bIsItems(1) = True
                    Else
                        If bIsFound = True Then
                            ' Looks up the newest history item for the matched tariff. Items are
                            ' written with amount 10000000 when active and 100000000 when stopped,
                            ' so "> 10000000" picks a medication whose last item was a stop marker
                            ' and adds it again as active. A tariff whose last item is active is
                            ' not repeated, and one with no history item is added.
                            Dim col = CurrentHistorie.Behandelingen.Where(Function(p) p.Item_TariffPrivate_ID = lTariefValue).OrderByDescending(Function(p) p.Treatment_TreatmentDate).ThenByDescending(Function(p) p.Treatment_Treatment_ID)
                            If col.Count > 0 Then
                                If col.First.Item_AmountElementSurfaces > 10000000 Then   ' niet gewijzigd dus geen behandelingen er in verwerken
                                    tariefMedicijnenDrasatra.Add(oTariefMedication)
                                    bIsItems(1) = True
                                End If
                            Else
                                tariefMedicijnenDrasatra.Add(oTariefMedication)
                                bIsItems(1) = True
                            End If
                        Else
                            ' A name with no matching tariff gets a new ID past the last tariff
                            ' seen and is queued for a new TariffPrivate row.
                            lMedicationIndex = lMedicationIndex + 1
                            lTariefValue = lTariefValue + lMedicationIndex
                            oTariefMedication.Abbreviation_Dutch = oMed.GenericName.Trim
                            oTariefMedication.Description_Dutch = oMed.Name.Trim
                            oTariefMedication.Dosage = oMed.Dosage
                            oTariefMedication.TariffPrivate_ID = lTariefValue
                            tariefMedicijnenMeldaVik.Add(oTariefMedication)
                            bIsItems(1) = True
                        End If
                    End If
                Next
            End If
            ' Tariff IDs already settled while walking the history. The last element is the free
            ' slot: a value is written into it and ReDim Preserve appends a fresh 0. Example: {0}
            ' becomes {1100007, 0} after recording 1100007.
            Dim iMedicationIsStopped() As Integer = {0}

            ' Nu moeten de overige medicijnen uit de behandeling historie verwerkt worden
            ' Bijvoorbeeld gestopt
            colBehandeling = From p In CurrentHistorie.Behandelingen
                             Where p.Item_TariffPrivate_ID > TariffPrivate.Recept_Start And
                                   p.Item_TariffPrivate_ID < TariffPrivate.Recept_End
                             Order By p.Treatment_TreatmentDate Descending,
                                      p.Treatment_Treatment_ID Descending,
                                      p.Item_TariffPrivate_ID
                             Select p
            If colBehandeling.Count > 0 Then
                For Each behandeling In colBehandeling
                    If CurrentMedicijn.Count > 0 Then
                        Dim bIsFound As Boolean = False
                        Dim bIsStopped As Boolean = False
                        Dim oTariefValue As New Request.Tarief
                        Dim sDescription As String = String.Empty
                        ' Both branches end the same way: the item counts as found once a current
                        ' medication's name, cut to 60 characters, equals its description. The
                        ' amount test only chooses which branch runs.
                        For Each oMed As Request.Medicijn In CurrentMedicijn
                            ' Als de eerste 60 karakters gelijk zijn dan is het hetzelfde medicijn
                            sDescription = Strings.Replace(oMed.Name.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary)
                            If sDescription.Length > 60 Then sDescription = Strings.Mid(sDescription, 1, 60)
                            bIsStopped = Strings.Replace(behandeling.TariffPrivate_Description.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary) = sDescription.Trim
                            If behandeling.Item_AmountElementSurfaces < 100000000 Then   ' Niet gestopt
                                If bIsStopped = False Then
                                    Continue For
                                End If
                                bIsFound = True
                                Exit For
                            Else
                                ' Na een insert/update
                                If bIsStopped Then
                                    bIsFound = True
                                    Exit For
                                End If
                            End If
                        Next

                        ' A history item that matches no current medication means its use has
                        ' stopped. A "gebruik gestopt" entry is queued when the item's
                        ' Authorization_Number does not yet contain "gestopt" and its tariff is
                        ' not recorded. That text is exactly 15 characters, the cut used when
                        ' writing, so the next save finds "gestopt" in it.
                        If Not bIsFound Then
                            ' Dit medicijn is gestopt
                            If InStr(behandeling.Item_Authorization_Number.ToLower, "gestopt") = 0 Then
                                ' Hier staat niet gestopt
                                Dim iStopped As Integer = 0
                                For iStopped = LBound(iMedicationIsStopped) To UBound(iMedicationIsStopped)
                                    If behandeling.Item_TariffPrivate_ID = iMedicationIsStopped(iStopped) Then
                                        bIsFound = True
                                        Exit For
                                    End If
                                Next

                                If bIsFound = False Then
                                    oTariefValue.Abbreviation_Dutch = ""
                                    oTariefValue.Description_Dutch = ""
                                    oTariefValue.Dosage = "gebruik gestopt"
                                    oTariefValue.TariffPrivate_ID = behandeling.Item_TariffPrivate_ID
                                    tariefMedicijnenDrasatra.Add(oTariefValue)
                                    bIsItems(1) = True
                                End If
                            Else
                                ' Hier staat wel gestopt
                                Dim iStopped As Integer = 0
                                ' The item already is a stop marker, so its tariff is recorded.
                                ' Older active items of the same tariff then hit the
                                ' recorded-tariff check and are not stopped a second time.
                                For iStopped = LBound(iMedicationIsStopped) To UBound(iMedicationIsStopped)
                                    ' Dezelfde behandeling/gestopt item komt maar 1 x voor
                                    If behandeling.Item_TariffPrivate_ID = iMedicationIsStopped(iStopped) Then
                                        bIsFound = True
                                        Exit For
                                    End If
                                Next
                                ' Anders extra rij invoegen met gestopt
                                If bIsFound = False Then
                                    If InStr(behandeling.Item_Authorization_Number.ToLower, "gestopt") = 0 Then
                                        oTariefValue.Abbreviation_Dutch = ""
                                        oTariefValue.Description_Dutch = ""
                                        oTariefValue.Dosage = "gebruik gestopt"
                                        oTariefValue.TariffPrivate_ID = behandeling.Item_TariffPrivate_ID
                                        tariefMedicijnenDrasatra.Add(oTariefValue)
                                        bIsItems(1) = True
                                        iMedicationIsStopped(UBound(iMedicationIsStopped)) = behandeling.Item_TariffPrivate_ID
                                        ReDim Preserve iMedicationIsStopped(UBound(iMedicationIsStopped) + 1)
                                    Else
                                        iMedicationIsStopped(UBound(iMedicationIsStopped)) = behandeling.Item_TariffPrivate_ID
                                        ReDim Preserve iMedicationIsStopped(UBound(iMedicationIsStopped) + 1)
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' With no current medications, every active item whose tariff is not yet
                        ' recorded and whose Authorization_Number lacks "gestopt" gets a "gebruik
                        ' gestopt" entry, and its tariff is recorded. Stop items only record their
                        ' tariff, so older items of the same tariff are skipped.
                        If behandeling.Item_AmountElementSurfaces < 100000000 Then   ' Niet gestopt
                            Dim bIsFound As Boolean = False
                            Dim iStopped As Integer = 0
                            For iStopped = LBound(iMedicationIsStopped) To UBound(iMedicationIsStopped)
                                If behandeling.Item_TariffPrivate_ID = iMedicationIsStopped(iStopped) Then
                                    bIsFound = True
                                    Exit For
                                End If
                            Next
                            If bIsFound = False Then
                                If InStr(behandeling.Item_Authorization_Number.ToLower, "gestopt") = 0 Then
                                    Dim oTariefValue As New Request.Tarief With {
                                        .Abbreviation_Dutch = "",
                                        .Description_Dutch = "",
                                        .Dosage = "gebruik gestopt",
                                        .TariffPrivate_ID = behandeling.Item_TariffPrivate_ID
                                    }
                                    tariefMedicijnenDrasatra.Add(oTariefValue)
                                    bIsItems(1) = True
                                    iMedicationIsStopped(UBound(iMedicationIsStopped)) = behandeling.Item_TariffPrivate_ID
                                    ReDim Preserve iMedicationIsStopped(UBound(iMedicationIsStopped) + 1)
                                End If
                            End If
                        Else
                            ' Hier staat wel gestopt
                            iMedicationIsStopped(UBound(iMedicationIsStopped)) = behandeling.Item_TariffPrivate_ID
                            ReDim Preserve iMedicationIsStopped(UBound(iMedicationIsStopped) + 1)
                        End If
                    End If
                Next
            End If

            ' Matches allergies the same way as medications, over the allergy tariff range. A
            ' match that may need writing goes to tariefAllergie, a new name goes to
            ' tariefAllergieMeldaVik, and IDs from 1099998 upward are capped into
            ' tariefAllergieDrasatra. The name fills both the abbreviation and the description.
            If CurrentAllergie.Count > 0 Then
                Dim iNewMedication As Integer = 0
                For Each oMed As Request.Allergie In CurrentAllergie
                    lAllergieAmountInsurance = lAllergieAmountInsurance + 1
                    Dim bIsFound As Boolean = False
                    Dim lTariefValue As Integer = TariffPrivate.Allergie_Start
                    Dim oTariefMedication As New Request.Tarief
                    Dim sDescription As String = String.Empty
                    For Each tarief In CurrentTarieven.Tarief
                        If tarief.TariffPrivate_ID > TariffPrivate.Allergie_Start And tarief.TariffPrivate_ID < TariffPrivate.Allergie_End Then
                            lTariefValue = tarief.TariffPrivate_ID
                            sDescription = Strings.Replace(oMed.Name.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary)
                            If sDescription.Length > 60 Then sDescription = Strings.Mid(sDescription, 1, 60)
                            If Strings.Replace(tarief.Description_Dutch.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary) = sDescription.Trim Then
                                bIsFound = True
                                oTariefMedication.Abbreviation_Dutch = oMed.Name.Trim
                                oTariefMedication.Description_Dutch = oMed.Name.Trim
                                oTariefMedication.Dosage = oMed.Dosage
                                oTariefMedication.TariffPrivate_ID = lTariefValue
                                Exit For
                            End If
                        End If
                    Next
                    If lTariefValue > 1099997 Then
                        oTariefMedication.TariffPrivate_ID = 1099998
                        tariefAllergieDrasatra.Add(oTariefMedication)
                        bIsItems(1) = True
                    Else
                        If bIsFound = True Then
                            Dim col = CurrentHistorie.Behandelingen.Where(Function(p) p.Item_TariffPrivate_ID = lTariefValue).OrderByDescending(Function(p) p.Treatment_TreatmentDate).ThenByDescending(Function(p) p.Treatment_Treatment_ID)
                            If col.Count > 0 Then
                                If col.First.Item_AmountElementSurfaces > 10000000 Then   ' niet gewijzigd dus geen behandelingen er in verwerken
                                    tariefAllergie.Add(oTariefMedication)
                                    bIsItems(1) = True
                                End If
                            Else
                                tariefAllergie.Add(oTariefMedication)
                                bIsItems(1) = True
                            End If
                        Else
                            iNewMedication = iNewMedication + 1
                            lTariefValue = lTariefValue + iNewMedication
                            oTariefMedication.Abbreviation_Dutch = oMed.Name.Trim
                            oTariefMedication.Description_Dutch = oMed.Name.Trim
                            oTariefMedication.Dosage = oMed.Dosage
                            oTariefMedication.TariffPrivate_ID = lTariefValue
                            tariefAllergieMeldaVik.Add(oTariefMedication)
                            bIsItems(1) = True
                        End If
                    End If
                Next
            End If
            ' Each COVID-19 answer maps to tariff Covid_Start + Id_Major*100 + Id_Minor. Example:
            ' major 1, minor 12 gives Covid_Start + 112. A sum of 0, or a tariff above 1201998,
            ' shows a message, empties both COVID-19 lists and stops the loop. No COVID-19 rows
            ' are then written this save, while other changes still are.
            If CurrentCovidResult.Count > 0 Then
                For Each oMed As Request.CovidResult In CurrentCovidResult
                    lCovidAmountInsurance = lCovidAmountInsurance + 1
                    Dim bIsFound As Boolean = False
                    Dim lTariefValue As Integer
                    Dim oTariefMedication As New Request.Tarief
                    Dim sDescription As String = String.Empty
                    lTariefValue = oMed.Id_Major * 100 + oMed.Id_Minor
                    If lTariefValue = 0 Then
                        MsgBox("Er is een fout in de Covid-19 retourwaarde ( = 0) van drasatra | dental." & NewLine & NewLine & "Neem contact op met MeldaVik.", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                        tariefCovidDrasatra.Clear()
                        tariefCovidMeldaVik.Clear()
                        Exit For
                    Else
                        lTariefValue = TariffPrivate.Covid_Start + lTariefValue
                        If lTariefValue > 1201998 Then
                            MsgBox("Er is een fout in de Covid-19 retourwaarde (> TariffPrivate.Covid_End - 1) van drasatra | dental." & NewLine & NewLine & "Neem contact op met MeldaVik.", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                            tariefCovidDrasatra.Clear()
                            tariefCovidMeldaVik.Clear()
                            Exit For
                        Else
                            If lTariefValue > 0 Then
                                ' IDs from 1200112 to 1200198 whose question contains "anders" are
                                ' moved to 1200199 before the lookup.
                                If lTariefValue > 1200111 And lTariefValue < 1200199 Then
                                    sDescription = Strings.Replace(oMed.Question.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary)
                                    If InStr(sDescription, "anders") <> 0 Then
                                        lTariefValue = 1200199
                                    End If
                                End If
                                For Each tarief In CurrentTarieven.Tarief
                                    If tarief.TariffPrivate_ID > TariffPrivate.Covid_Start And tarief.TariffPrivate_ID < TariffPrivate.Covid_End Then
                                        If lTariefValue = tarief.TariffPrivate_ID Then
                                            bIsFound = True
                                            sDescription = Strings.Replace(oMed.Question.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary)
                                            ' A question over 60 characters becomes its first 35
                                            ' characters, "...", and its last 22, which is 60
                                            ' again. Example: an 80-character question keeps
                                            ' characters 1-35 and 59-80.
                                            If sDescription.Length > 60 Then sDescription = Strings.Mid(sDescription, 1, 35) & "..." & Strings.Mid(sDescription, sDescription.Length - 21)
                                            oTariefMedication.Abbreviation_Dutch = "(auto)"
                                            oTariefMedication.Description_Dutch = sDescription.Trim
                                            oTariefMedication.Dosage = oMed.Answer
                                            oTariefMedication.TariffPrivate_ID = lTariefValue
                                            Exit For
                                        End If
                                    End If
                                Next
                                If bIsFound = True Then
                                    ' Same re-add rule as for medications: an answer whose tariff
                                    ' has no history item, or whose last item is a stop marker,
                                    ' gets an Item row.
                                    Dim col = CurrentHistorie.Behandelingen.Where(Function(p) p.Item_TariffPrivate_ID = lTariefValue).OrderByDescending(Function(p) p.Treatment_TreatmentDate).ThenByDescending(Function(p) p.Treatment_Treatment_ID)
                                    If col.Count > 0 Then
                                        If col.First.Item_AmountElementSurfaces > 10000000 Then   ' niet gewijzigd dus geen behandelingen er in verwerken
                                            tariefCovidDrasatra.Add(oTariefMedication)
                                            bIsItems(1) = True
                                        End If
                                    Else
                                        tariefCovidDrasatra.Add(oTariefMedication)
                                        bIsItems(1) = True
                                    End If
                                Else
                                    ' An answer whose tariff is not in Tarief is queued for a new
                                    ' TariffPrivate row under the computed ID.
                                    oTariefMedication.Abbreviation_Dutch = "(auto)"
                                    sDescription = Strings.Replace(oMed.Question.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary)
                                    If sDescription.Length > 60 Then sDescription = Strings.Mid(sDescription, 1, 35) & "..." & Strings.Mid(sDescription, sDescription.Length - 21)
                                    oTariefMedication.Description_Dutch = sDescription
                                    oTariefMedication.Dosage = oMed.Answer
                                    oTariefMedication.TariffPrivate_ID = lTariefValue
                                    tariefCovidMeldaVik.Add(oTariefMedication)
                                    bIsItems(1) = True
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            Dim iAllergieIsStopped() As Integer = {0}
            ' Walks the allergy history the same way as the medication history, with "allergie
            ' gestopt" as the stop text and iAllergieIsStopped as the settled list.
            colBehandeling = From p In CurrentHistorie.Behandelingen
                             Where p.Item_TariffPrivate_ID > TariffPrivate.Allergie_Start And
                                   p.Item_TariffPrivate_ID < TariffPrivate.Allergie_End
                             Order By p.Treatment_TreatmentDate Descending,
                                      p.Treatment_Treatment_ID Descending,
                                      p.Item_TariffPrivate_ID
                             Select p
            If colBehandeling.Count > 0 Then
                For Each behandeling In colBehandeling
                    If CurrentAllergie.Count > 0 Then
                        Dim bIsFound As Boolean = False
                        Dim bIsStopped As Boolean = False
                        Dim oTariefValue As New Request.Tarief
                        Dim sDescription As String = String.Empty
                        For Each oMed As Request.Allergie In CurrentAllergie
                            ' Als de eerste 60 karakters gelijk zijn dan is het hetzelfde product
                            bIsStopped = Strings.Replace(behandeling.TariffPrivate_Description.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary) = Strings.Replace(oMed.Name.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary)
                            If behandeling.Item_AmountElementSurfaces < 100000000 Then   ' Niet gestopt
                                sDescription = Strings.Replace(oMed.Name.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary)
                                If sDescription.Length > 60 Then sDescription = Strings.Mid(sDescription, 1, 60)
                                bIsStopped = Strings.Replace(behandeling.TariffPrivate_Description.ToLower.Trim, "**", "'", 1, -1, CompareMethod.Binary) = sDescription.Trim
                                If bIsStopped = False Then
                                    Continue For
                                End If
                                bIsFound = True
                                Exit For
                            Else
                                ' Na een insert/update
                                If bIsStopped Then
                                    bIsFound = True
                                    Exit For
                                End If
                            End If
                        Next
                        ' Here an allergy item that already carries "gestopt" is neither queued
                        ' nor recorded.
                        If bIsFound = False Then
                            ' Deze allergie is gestopt

                            If InStr(behandeling.Item_Authorization_Number.ToLower, "gestopt") = 0 Then
                                ' Hier staat niet gestopt
                                Dim iStopped As Integer = 0
                                For iStopped = LBound(iAllergieIsStopped) To UBound(iAllergieIsStopped)
                                    If behandeling.Item_TariffPrivate_ID = iAllergieIsStopped(iStopped) Then
                                        bIsFound = True
                                        Exit For
                                    End If
                                Next

                                If bIsFound = False Then
                                    oTariefValue.Abbreviation_Dutch = ""
                                    oTariefValue.Description_Dutch = ""
                                    oTariefValue.Dosage = "allergie gestopt"
                                    oTariefValue.TariffPrivate_ID = behandeling.Item_TariffPrivate_ID
                                    tariefAllergie.Add(oTariefValue)
                                    bIsItems(1) = True
                                End If
                            End If
                        End If
                    Else
                        ' With no current allergies, active items get an "allergie gestopt" entry
                        ' once per tariff and stop items record their tariff, as in the medication
                        ' walk.
                        If behandeling.Item_AmountElementSurfaces < 100000000 Then   ' Niet gestopt
                            Dim bIsFound As Boolean = False
                            Dim iStopped As Integer = 0
                            For iStopped = LBound(iAllergieIsStopped) To UBound(iAllergieIsStopped)
                                If behandeling.Item_TariffPrivate_ID = iAllergieIsStopped(iStopped) Then
                                    bIsFound = True
                                    Exit For
                                End If
                            Next
                            If bIsFound = False Then
                                If InStr(behandeling.Item_Authorization_Number.ToLower, "gestopt") = 0 Then
                                    Dim oTariefValue As New Request.Tarief With {
                                        .Abbreviation_Dutch = "",
                                        .Description_Dutch = "",
                                        .Dosage = "allergie gestopt",
                                        .TariffPrivate_ID = behandeling.Item_TariffPrivate_ID
                                    }
                                    tariefAllergie.Add(oTariefValue)
                                    bIsItems(1) = True
                                    iAllergieIsStopped(UBound(iAllergieIsStopped)) = behandeling.Item_TariffPrivate_ID
                                    ReDim Preserve iAllergieIsStopped(UBound(iAllergieIsStopped) + 1)
                                End If
                            End If
                        Else
                            ' Hier staat wel gestopt
                            iAllergieIsStopped(UBound(iAllergieIsStopped)) = behandeling.Item_TariffPrivate_ID
                            ReDim Preserve iAllergieIsStopped(UBound(iAllergieIsStopped) + 1)
                        End If
                    End If
                Next
            End If
            ' Medication yes/no compares the newest item in the Medicatie_Nee..Medicatie_Ja range
            ' with lMedicatie. A non-Nee item stores the count times 10000000, so dividing by
            ' 10000000 gives the previous count. Example: a last item of 30000000 with 2
            ' medications now gives 3 ≠ 2, so a new Ja item is queued. A Nee item, or no item at
            ' all, combined with current medications also gives Ja.
            Dim lMedicatieMeldaVik As Integer = 0
            colBehandeling = From p In CurrentHistorie.Behandelingen
                             Where p.Item_TariffPrivate_ID >= TariffPrivate.Medicatie_Nee And
                                   p.Item_TariffPrivate_ID <= TariffPrivate.Medicatie_Ja
                             Order By p.Treatment_TreatmentDate Descending,
                                      p.Treatment_Treatment_ID Descending,
                                      p.Item_TariffPrivate_ID
                             Select p
            If colBehandeling.Count > 0 Then
                If colBehandeling.First.Item_TariffPrivate_ID = TariffPrivate.Medicatie_Nee Then
                    If lMedicatie <> 0 Then
                        lMedicatieMeldaVik = TariffPrivate.Medicatie_Ja
                        bIsItems(3) = True
                    End If
                Else
                    If colBehandeling.First.Item_AmountElementSurfaces \ 10000000 <> lMedicatie Then
                        If lMedicatie = 0 Then
                            lMedicatieMeldaVik = TariffPrivate.Medicatie_Nee
                        Else
                            lMedicatieMeldaVik = TariffPrivate.Medicatie_Ja
                        End If
                        bIsItems(3) = True
                    End If
                End If
            Else
                If lMedicatie > 0 Then
                    lMedicatieMeldaVik = TariffPrivate.Medicatie_Ja
                    bIsItems(3) = True
                End If
            End If
            If bIsItems(3) And lMedicatie = 0 Then      ' Medicatie verwijderd dus is er niet meer
                lMedicatieMeldaVik = TariffPrivate.Medicatie_Nee
            End If
            Dim lMTIMeldaVik As Integer = 0
            Dim lMTIDrasatra As Integer = 0
            ' "-1" skips the MTI check, so no MTI item can be written. Blank counts as 0. Other
            ' text is converted to Integer, and non-numeric text throws into the outer Catch.
            If CurrentPatient.MTI.Trim <> "-1" Then
                If CurrentPatient.MTI.Trim = "" Then
                    lMTIDrasatra = 0
                Else
                    lMTIDrasatra = CurrentPatient.MTI
                End If
                colBehandeling = From p In CurrentHistorie.Behandelingen
                                 Where p.Item_TariffPrivate_ID >= TariffPrivate.MTI_Nee And
                                       p.Item_TariffPrivate_ID <= TariffPrivate.MTI_Ja
                                 Order By p.Treatment_TreatmentDate Descending,
                                          p.Treatment_Treatment_ID Descending,
                                          p.Item_TariffPrivate_ID
                                 Select p
                ' Same yes/no logic as for medication, using the MTI range and flag 4.
                If colBehandeling.Count > 0 Then
                    If colBehandeling.First.Item_TariffPrivate_ID = TariffPrivate.MTI_Nee Then
                        If lMTIDrasatra <> 0 Then
                            lMTIMeldaVik = TariffPrivate.MTI_Ja
                            bIsItems(4) = True
                        End If
                    Else
                        If colBehandeling.First.Item_AmountElementSurfaces \ 10000000 <> lMTIDrasatra Then
                            If lMTIDrasatra = 0 Then
                                lMTIMeldaVik = TariffPrivate.MTI_Nee
                            Else
                                lMTIMeldaVik = TariffPrivate.MTI_Ja
                            End If
                            bIsItems(4) = True
                        End If
                    End If
                Else
                    If lMTIDrasatra > 0 Then
                        lMTIMeldaVik = TariffPrivate.MTI_Ja
                        bIsItems(4) = True
                    End If
                End If
                If bIsItems(4) And lMTIDrasatra = 0 Then     ' MTI verwijderd dus is er niet meer
                    lMTIMeldaVik = TariffPrivate.MTI_Nee
                End If
            End If
            ' dateMisc becomes the date of the new Treatment row, and it falls back to now when
            ' InformatieDatum is not a date.
            Dim dateMisc As Date
            Try
                If Not (Date.TryParse(CurrentPatient.InformatieDatum, dateMisc)) Then
                    dateMisc = Now()
                End If
            Catch ex As Exception
                dateMisc = Now()
            End Try
            ' Verzamel de anamnese vragen tekst voor Behandeling "Informatie Social Anamnese"
            Dim aQuestions = CurrentAnamneseItems
            Dim sQuestions As String = String.Empty
            ' One line per anamnesis item, "AsaScore|Answer|Question" followed by a line break.
            ' This is the text stored in DetailsAnamnesisSocial.
            For Each oAnamneseItem In aQuestions
                sQuestions = sQuestions & oAnamneseItem.AsaScore & "|" & oAnamneseItem.Answer & "|" & oAnamneseItem.Question & NewLine
            Next
            Dim sQuestionsOriginal As String = ActivePatient.DetailsAnamnesisSocial
            ' The stored text holds apostrophes as "**", as the update below writes them. Removing
            ' every "*" from it and every apostrophe from the new text lets them be compared
            ' without that encoding. Example: stored "patient**s" and new "patient's" both become
            ' "patients". "" then means unchanged; otherwise sQuestionsOriginal holds the new text
            ' to write.
            If Strings.Replace(sQuestionsOriginal, "*", "") = Strings.Replace(sQuestions, "'", "") Then
                sQuestionsOriginal = ""
            Else
                sQuestionsOriginal = sQuestions
            End If
            ' m_dateLastSaved equal to 1/1/1900 is taken as "not saved yet". After an earlier
            ' save, if LastModified_AnamnesisMedical no longer equals m_dateLastSaved, the method
            ' returns without writing unless a flag is set. Otherwise the social text and the
            ' dates are checked below.
            If m_dateLastSaved <> "1/1/1900" And dateLastModified <> m_dateLastSaved Then  ' eerste keer opslaan is altijd true
                Dim bIsChange As Boolean = False
                For iIndex = LBound(bIsItems) To UBound(bIsItems)
                    If bIsItems(iIndex) = True Then
                        bIsChange = True
                        Exit For
                    End If
                Next
                ' No flag is set: the save buttons are turned off, the date label reports no
                ' changes, and the method returns before any Treatment row is created.
                If bIsChange = False Then
                    RibbonApplicationMenuMenuItem_Save.IsEnabled = False
                    RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.IsEnabled = False
                    m_bIsSaved = False
                    RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.Label = SaveResult_NotSaved
                    If lblAnamnese_Date.Content.ToString <> "niet bepaald" Then
                        lblAnamnese_Date.Content = "op " & CurrentPatient.AnamneseDatum_Drasatra & " - gecontroleeerd, er zijn vandaag geen wijzigingen"
                    Else
                        lblAnamnese_Date.Content = "gecontroleeerd, er zijn vandaag geen wijzigingen"
                    End If
                    lblStatusBarAccesstext.Content = "Gereed"
                    ProgressBar.Visibility = Visibility.Hidden
                    ProgressBar.Width = 0
                    ProgressBar.IsIndeterminate = False
                    Me.Focus()
                    Exit Sub
                End If
            Else
                ' In MeldaVik database kan sQuestionsOriginal niet leeg zijn, in RalveVio kan dat wel zijn
                If sQuestionsOriginal = "" And bIsItems(7) = False Then
                    ' And binds tighter than Or. The test therefore reads: dateMisc and
                    ' dateAnamnese fall on the same day, or both dates equal those kept from the
                    ' last save. If so, the newest item in the
                    ' Anamnese_Opgeslagen_Misc..GeenWijzigen range is examined.
                    If dateMisc.ToShortDateString = dateAnamnese.ToShortDateString Or (m_dateLastAnamnesis = dateAnamnese) And m_dateLastMisc = dateMisc Then
                        Dim col = CurrentHistorie.Behandelingen.Where(Function(p) p.Item_TariffPrivate_ID >= TariffPrivate.Anamnese_Opgeslagen_Misc And
                                                               p.Item_TariffPrivate_ID <= TariffPrivate.Anamnese_Opgeslagen_GeenWijzigen).OrderByDescending(Function(p) p.Treatment_TreatmentDate).ThenByDescending(Function(p) p.Treatment_Treatment_ID).ThenBy(Function(p) p.Item_TariffPrivate_ID)
                        If col.Count > 0 Then

                            ' If that item's treatment date equals dateAnamnese, or else dateMisc,
                            ' and no flag is set, the method returns as above. When no such item
                            ' exists, or its date matches neither, flag 5 is set instead.
                            If col.First.Treatment_TreatmentDate = dateAnamnese Then
                                Dim bIsChange As Boolean = False
                                For iIndex = LBound(bIsItems) To UBound(bIsItems)
                                    If bIsItems(iIndex) = True Then
                                        bIsChange = True
                                        Exit For
                                    End If
                                Next
                                If bIsChange = False Then
                                    RibbonApplicationMenuMenuItem_Save.IsEnabled = False
                                    RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.IsEnabled = False
                                    m_bIsSaved = False
                                    RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.Label = SaveResult_NotSaved
                                    If lblAnamnese_Date.Content.ToString <> "niet bepaald" Then
                                        lblAnamnese_Date.Content = "op " & CurrentPatient.AnamneseDatum_Drasatra & " - gecontroleeerd, er zijn vandaag geen wijzigingen"
                                    Else
                                        lblAnamnese_Date.Content = "gecontroleeerd, er zijn vandaag geen wijzigingen"
                                    End If
                                    lblStatusBarAccesstext.Content = "Gereed"
                                    ProgressBar.Visibility = Visibility.Hidden
                                    ProgressBar.Width = 0
                                    ProgressBar.IsIndeterminate = False
                                    Me.Focus()
                                    Exit Sub
                                End If
                            Else
                                If col.First.Treatment_TreatmentDate = dateMisc Then
                                    Dim bIsChange As Boolean = False
                                    For iIndex = LBound(bIsItems) To UBound(bIsItems)
                                        If bIsItems(iIndex) = True Then
                                            bIsChange = True
                                            Exit For
                                        End If
                                    Next
                                    If bIsChange = False Then
                                        RibbonApplicationMenuMenuItem_Save.IsEnabled = False
                                        RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.IsEnabled = False
                                        m_bIsSaved = False
                                        RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.Label = SaveResult_NotSaved
                                        If lblAnamnese_Date.Content.ToString <> "niet bepaald" Then
                                            lblAnamnese_Date.Content = "op " & CurrentPatient.AnamneseDatum_Drasatra & " - gecontroleeerd, er zijn vandaag geen wijzigingen"
                                        Else
                                            lblAnamnese_Date.Content = "gecontroleeerd, er zijn vandaag geen wijzigingen"
                                        End If
                                        lblStatusBarAccesstext.Content = "Gereed"
                                        ProgressBar.Visibility = Visibility.Hidden
                                        ProgressBar.Width = 0
                                        ProgressBar.IsIndeterminate = False
                                        Me.Focus()
                                        Exit Sub
                                    End If
                                Else
                                    bIsItems(5) = True ' Informatie datum verwijderd
                                End If
                            End If
                        Else
                            bIsItems(5) = True      ' Informatie datum dus ook 'Social Info Anamnese'-tekst verwijderd
                        End If
                    Else
                        ' Dates that match neither each other nor the last save also set flag 5.
                        bIsItems(5) = True
                    End If
                End If
            End If

            Dim lTreatmentIDMeldaVik As Integer

            ' The next Treatment_ID is the table-wide MAX + 1, not one per patient. On an empty
            ' table MAX returns NULL, and the first ID becomes 1.
            sSQL = "Select MAX(Treatment_ID) As LastTreatment "
            sSQL = sSQL & "FROM Treatment"
            cmd = New OleDbCommand(sSQL _
                                   , con)
            lTreatmentIDMeldaVik = 0
            If (cmd.Connection.State And ConnectionState.Open) = False Then cmd.Connection.Open()
            If (cmd.Connection.State And ConnectionState.Open) Then
                Dim dr As OleDbDataReader
                dr = cmd.ExecuteReader(CommandBehavior.Default)
                While dr.Read = True
                    If Not IsDBNull(dr("LastTreatment")) Then lTreatmentIDMeldaVik = dr("LastTreatment")
                End While
                lTreatmentIDMeldaVik = lTreatmentIDMeldaVik + 1
                dr.Close()
            End If

            ' The new Treatment gets the computed ID as a literal and the patient and care
            ' professional through the four placeholders. dateMisc goes in as a quoted literal,
            ' and both invoice IDs and Correction are 0. Correction 0 keeps the treatment visible
            ' to the queries at the top, which skip corrections.
            sSQL = "INSERT INTO Treatment(Treatment_ID, Patient_ID, Operator_ID, InvoicePrivateOnOperator_ID, InvoiceInsuranceOnOperator_ID, TreatmentDate, InvoicePrivate_ID, InvoiceInsurance_ID, Correction )"
            sSQL = sSQL & "VALUES ("
            sSQL = sSQL & lTreatmentIDMeldaVik
            sSQL = sSQL & ",?"
            sSQL = sSQL & ",?"
            sSQL = sSQL & ",?"
            sSQL = sSQL & ",?"
            If IsSQLServer Then
                sSQL = sSQL & ",'" & Strings.Format(dateMisc, "MM/dd/yyyy") & "'"
            Else
                sSQL = sSQL & ",'" & dateMisc.ToShortDateString & "'"
            End If
            sSQL = sSQL & "," & "0"
            sSQL = sSQL & "," & "0"
            sSQL = sSQL & "," & "0"
            sSQL = sSQL & ")"
            cmd = New OleDbCommand(sSQL _
                                   , con)
            ' Bound in placeholder order: Patient_ID, then CareProfessional_ID for Operator_ID and
            ' for both invoice operator columns.
            cmd.Parameters.AddWithValue("?", ActivePatient.Patient_ID)
            cmd.Parameters.AddWithValue("?", ActivePatient.CareProfessional_ID)
            cmd.Parameters.AddWithValue("?", ActivePatient.CareProfessional_ID)
            cmd.Parameters.AddWithValue("?", ActivePatient.CareProfessional_ID)
            cmd.ExecuteNonQuery()

            ' Allergy yes/no item: amount 10000000, lAllergie as its tariff and an empty
            ' Authorization_Number.
            If bIsItems(0) = True Then
                sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                sSQL = sSQL & "VALUES ("
                sSQL = sSQL & lTreatmentIDMeldaVik
                sSQL = sSQL & "," & 10000000 ' Aantal elementen
                sSQL = sSQL & "," & lAllergie
                sSQL = sSQL & "," & 0
                sSQL = sSQL & "," & 0
                sSQL = sSQL & "," & "''"
                sSQL = sSQL & ")"
                cmd = New OleDbCommand(sSQL _
                                       , con)
                cmd.ExecuteNonQuery()
            End If

            If bIsItems(1) Then
                ' Whenever any COVID-19 row is written, it is preceded by one item with tariff
                ' m_lCovid_Drasatra.
                If tariefCovidDrasatra.Count > 0 Or tariefCovidMeldaVik.Count > 0 Then
                    sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                    sSQL = sSQL & "VALUES ("
                    sSQL = sSQL & lTreatmentIDMeldaVik
                    sSQL = sSQL & "," & 10000000 ' Aantal elementen
                    sSQL = sSQL & "," & m_lCovid_Drasatra
                    sSQL = sSQL & "," & 0
                    sSQL = sSQL & "," & 0
                    sSQL = sSQL & "," & "''"
                    sSQL = sSQL & ")"
                    cmd = New OleDbCommand(sSQL _
                                           , con)
                    cmd.ExecuteNonQuery()
                End If
                If tariefCovidDrasatra.Count > 0 Then
                    For Each Medicijn In tariefCovidDrasatra
                        sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                        sSQL = sSQL & "VALUES ("
                        sSQL = sSQL & lTreatmentIDMeldaVik
                        sSQL = sSQL & "," & 10000000 ' Aantal elementen
                        sSQL = sSQL & "," & Medicijn.TariffPrivate_ID
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & ",?"
                        sSQL = sSQL & ")"
                        cmd = New OleDbCommand(sSQL _
                                               , con)
                        ' Authorization_Number takes the answer text with apostrophes written as
                        ' "**", cut to 15 characters.
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Dosage, "'", "**", 1, -1, CompareMethod.Binary), 1, 15))
                        cmd.ExecuteNonQuery()
                    Next
                End If
                If tariefCovidMeldaVik.Count > 0 Then
                    For Each Medicijn In tariefCovidMeldaVik
                        ' New tariff row: numeric fields 0, Hygienist_Permitted 1, and the code
                        ' and later text fields empty. The four placeholders take, in order, the
                        ' abbreviation cut to 32, the description cut to 60, and the same two
                        ' again, filling the English and Dutch columns alike. Description_Dutch is
                        ' what the name lookup matches on the next save. The Item row for the new
                        ' tariff follows.
                        sSQL = "INSERT INTO TariffPrivate(TariffPrivate_ID, FO1, FO2, FN1, FN2, FS, IT, IO, Invoice, Points, Element, Surfaces, LabCosts, Authorization_Obliged, Abbreviation_English, Tariffcode_English, Description_English, Abbreviation_Dutch, Tariffcode_Dutch, Description_Dutch, Hygienist_Permitted, Dental_Location, OverruleHourTariff, LabCostsDefault, DefaultTime, UPT, NZa2012, UPT2013and2014)"
                        sSQL = sSQL & "VALUES ("
                        sSQL = sSQL & Medicijn.TariffPrivate_ID
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & ",?" '32 lengte van het veld
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & ",?" '60 lengte van het veld
                        sSQL = sSQL & ",?" '32 lengte van het veld
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & ",?" '60 lengte van het veld
                        sSQL = sSQL & "," & 1
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & ")"
                        cmd = New OleDbCommand(sSQL _
                                               , con)
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Abbreviation_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 32))
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Description_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 60))
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Abbreviation_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 32))
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Description_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 60))
                        cmd.ExecuteNonQuery()
                        sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                        sSQL = sSQL & "VALUES ("
                        sSQL = sSQL & lTreatmentIDMeldaVik
                        sSQL = sSQL & "," & 10000000 ' Aantal elementen
                        sSQL = sSQL & "," & Medicijn.TariffPrivate_ID
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & ",?"
                        sSQL = sSQL & ")"
                        cmd = New OleDbCommand(sSQL _
                                               , con)
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Dosage, "'", "**", 1, -1, CompareMethod.Binary), 1, 15))
                        cmd.ExecuteNonQuery()
                    Next
                End If
                If tariefAllergieMeldaVik.Count > 0 Then
                    For Each Medicijn In tariefAllergieMeldaVik
                        ' Same TariffPrivate and Item pair as for new COVID-19 tariffs, here for
                        ' allergy names not yet in Tarief.
                        sSQL = "INSERT INTO TariffPrivate(TariffPrivate_ID, FO1, FO2, FN1, FN2, FS, IT, IO, Invoice, Points, Element, Surfaces, LabCosts, Authorization_Obliged, Abbreviation_English, Tariffcode_English, Description_English, Abbreviation_Dutch, Tariffcode_Dutch, Description_Dutch, Hygienist_Permitted, Dental_Location, OverruleHourTariff, LabCostsDefault, DefaultTime, UPT, NZa2012, UPT2013and2014)"
                        sSQL = sSQL & "VALUES ("
                        sSQL = sSQL & Medicijn.TariffPrivate_ID
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & ",?" '32 lengte van het veld
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & ",?" '60 lengte van het veld
                        sSQL = sSQL & ",?" '32 lengte van het veld
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & ",?" '60 lengte van het veld
                        sSQL = sSQL & "," & 1
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & ")"
                        cmd = New OleDbCommand(sSQL _
                                               , con)
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Abbreviation_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 32))
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Description_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 60))
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Abbreviation_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 32))
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Description_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 60))
                        cmd.ExecuteNonQuery()
                        sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                        sSQL = sSQL & "VALUES ("
                        sSQL = sSQL & lTreatmentIDMeldaVik
                        sSQL = sSQL & "," & 10000000 ' Aantal elementen
                        sSQL = sSQL & "," & Medicijn.TariffPrivate_ID
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & ",?"
                        sSQL = sSQL & ")"
                        cmd = New OleDbCommand(sSQL _
                                               , con)
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Dosage, "'", "**", 1, -1, CompareMethod.Binary), 1, 15))
                        cmd.ExecuteNonQuery()
                    Next
                End If
                If tariefAllergie.Count > 0 Then
                    For Each Medicijn In tariefAllergie
                        sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                        sSQL = sSQL & "VALUES ("
                        sSQL = sSQL & lTreatmentIDMeldaVik
                        ' A stop entry is written with amount 100000000, which the history walks
                        ' read as a stop marker. Other entries get 10000000.
                        If Medicijn.Dosage = "allergie gestopt" Then
                            sSQL = sSQL & "," & 100000000 ' Aantal elementen
                        Else
                            sSQL = sSQL & "," & 10000000 ' Aantal elementen
                        End If
                        sSQL = sSQL & "," & Medicijn.TariffPrivate_ID
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & ",?"
                        sSQL = sSQL & ")"
                        cmd = New OleDbCommand(sSQL _
                                               , con)
                        ' Cut at 16, so the "allergie gestopt" marker is stored whole and the
                        ' history check finds "gestopt" in it on the next save.
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Dosage, "'", "**", 1, -1, CompareMethod.Binary), 1, 16))
                        cmd.ExecuteNonQuery()
                    Next
                End If
                If tariefMedicijnenMeldaVik.Count > 0 Then
                    For Each Medicijn In tariefMedicijnenMeldaVik
                        ' Same TariffPrivate and Item pair for medication names not yet in Tarief,
                        ' with the generic name as the abbreviation.
                        sSQL = "INSERT INTO TariffPrivate(TariffPrivate_ID, FO1, FO2, FN1, FN2, FS, IT, IO, Invoice, Points, Element, Surfaces, LabCosts, Authorization_Obliged, Abbreviation_English, Tariffcode_English, Description_English, Abbreviation_Dutch, Tariffcode_Dutch, Description_Dutch, Hygienist_Permitted, Dental_Location, OverruleHourTariff, LabCostsDefault, DefaultTime, UPT, NZa2012, UPT2013and2014)"
                        sSQL = sSQL & "VALUES ("
                        sSQL = sSQL & Medicijn.TariffPrivate_ID
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & ",?" '32 lengte van het veld
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & ",?" '60 lengte van het veld
                        sSQL = sSQL & ",?" '32 lengte van het veld
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & ",?" '60 lengte van het veld
                        sSQL = sSQL & "," & 1
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & "," & "''"
                        sSQL = sSQL & ")"
                        cmd = New OleDbCommand(sSQL _
                                               , con)
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Abbreviation_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 32))
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Description_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 60))
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Abbreviation_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 32))
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Description_Dutch, "'", "**", 1, -1, CompareMethod.Binary), 1, 60))
                        cmd.ExecuteNonQuery()
                        sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                        sSQL = sSQL & "VALUES ("
                        sSQL = sSQL & lTreatmentIDMeldaVik
                        sSQL = sSQL & "," & 10000000 ' Aantal elementen
                        sSQL = sSQL & "," & Medicijn.TariffPrivate_ID
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & ",?"
                        sSQL = sSQL & ")"
                        cmd = New OleDbCommand(sSQL _
                                               , con)
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Dosage, "'", "**", 1, -1, CompareMethod.Binary), 1, 15))
                        cmd.ExecuteNonQuery()
                    Next
                End If
                If tariefMedicijnenDrasatra.Count > 0 Then
                    For Each Medicijn In tariefMedicijnenDrasatra
                        sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                        sSQL = sSQL & "VALUES ("
                        sSQL = sSQL & lTreatmentIDMeldaVik
                        ' As for allergies, amount 100000000 marks a stop. The 15-character cut
                        ' below keeps "gebruik gestopt" whole.
                        If Medicijn.Dosage = "gebruik gestopt" Then
                            sSQL = sSQL & "," & 100000000 ' Aantal elementen
                        Else
                            sSQL = sSQL & "," & 10000000 ' Aantal elementen
                        End If
                        sSQL = sSQL & "," & Medicijn.TariffPrivate_ID
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & "," & 0
                        sSQL = sSQL & ",?"
                        sSQL = sSQL & ")"
                        cmd = New OleDbCommand(sSQL _
                                           , con)
                        cmd.Parameters.AddWithValue("?", Strings.Mid(Strings.Replace(Medicijn.Dosage, "'", "**", 1, -1, CompareMethod.Binary), 1, 15))
                        cmd.ExecuteNonQuery()
                    Next
                End If
            End If
            If bIsItems(3) Then
                sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                sSQL = sSQL & "VALUES ("
                sSQL = sSQL & lTreatmentIDMeldaVik
                ' A Nee item is written with amount 10000000 by forcing the count to 1. A Ja item
                ' carries the medication count times 10000000, the value the yes/no check divides
                ' back on the next save.
                If lMedicatieMeldaVik = TariffPrivate.Medicatie_Nee Then lMedicatie = 1
                sSQL = sSQL & "," & lMedicatie * 10000000 ' Aantal elementen
                sSQL = sSQL & "," & lMedicatieMeldaVik
                sSQL = sSQL & "," & 0
                sSQL = sSQL & "," & 0
                If lMedicatie = 0 Then
                    sSQL = sSQL & "," & "'medicatie gestopt'"
                Else
                    sSQL = sSQL & "," & "''"
                End If
                sSQL = sSQL & ")"
                cmd = New OleDbCommand(sSQL _
                                   , con)
                cmd.ExecuteNonQuery()
            End If
            If bIsItems(4) Then
                sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                sSQL = sSQL & "VALUES ("
                sSQL = sSQL & lTreatmentIDMeldaVik
                ' The 5870 item is always written with amount 10000000. 5871 carries lMTIDrasatra
                ' times 10000000.
                If lMTIMeldaVik = TariffPrivate.MTI_Nee Then lMTIDrasatra = 1
                sSQL = sSQL & "," & lMTIDrasatra * 10000000 ' Aantal elementen
                sSQL = sSQL & "," & lMTIMeldaVik
                sSQL = sSQL & "," & 0
                sSQL = sSQL & "," & 0
                If lMTIDrasatra = 0 Then
                    sSQL = sSQL & "," & "'MTI gestopt'"
                Else
                    sSQL = sSQL & "," & "''"
                End If
                sSQL = sSQL & ")"
                cmd = New OleDbCommand(sSQL _
                                   , con)
                cmd.ExecuteNonQuery()
            End If
            ' With flag 5 only a GeenWijzigen item is added, and the matrix rows, the ASA item,
            ' the social text and a second Treatment are skipped. The PostIt rows and the Patient
            ' updates further down still run.
            If bIsItems(5) Then
                sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                sSQL = sSQL & "VALUES ("
                sSQL = sSQL & lTreatmentIDMeldaVik
                sSQL = sSQL & "," & 10000000 ' Aantal elementen
                sSQL = sSQL & "," & TariffPrivate.Anamnese_Opgeslagen_GeenWijzigen ' Informatie Anamnese verwijderd
                sSQL = sSQL & "," & 0
                sSQL = sSQL & "," & 0
                sSQL = sSQL & "," & "''"
                sSQL = sSQL & ")"
                cmd = New OleDbCommand(sSQL _
                                   , con)
                cmd.ExecuteNonQuery()
            Else
                ' Deze moet eerst worden uitgevoerd omdat dan anders een andere behandeling wordt uitgevoerd
                sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                sSQL = sSQL & "VALUES ("
                sSQL = sSQL & lTreatmentIDMeldaVik
                sSQL = sSQL & "," & 10000000 ' Aantal elementen
                ' The anamnesis item is Algemeen when the social text changed or the matrix has
                ' rows to write. Otherwise it is GeenWijzigen.
                If sQuestionsOriginal = "" Then
                    If bIsItems(7) Then
                        sSQL = sSQL & "," & TariffPrivate.Anamnese_Opgeslagen_Algemeen ' Informatie Anamnese wijziging
                    Else
                        sSQL = sSQL & "," & TariffPrivate.Anamnese_Opgeslagen_GeenWijzigen ' Informatie Anamnese verwijderd en nee of leeg in MeldaVik (sQuestionsOriginal = "")
                    End If
                Else
                    sSQL = sSQL & "," & TariffPrivate.Anamnese_Opgeslagen_Algemeen ' Informatie Anamnese wijziging
                End If
                sSQL = sSQL & "," & 0
                sSQL = sSQL & "," & 0
                sSQL = sSQL & "," & "''"
                sSQL = sSQL & ")"
                cmd = New OleDbCommand(sSQL _
                                   , con)
                cmd.ExecuteNonQuery()

                ' Sla de gewijzigde RalveVio anamnese matrix op in de database
                If bIsItems(7) Then
                    Dim bSondeAsaWarning As Boolean = False
                    For lIndex = LBound(m_dateAnamnesisMatrix) To UBound(m_dateAnamnesisMatrix)
                        If lAnamnese(lIndex) > 0 Then
                            sSQL = "INSERT INTO AnamnesisMedical(Treatment_ID, Matrix)"
                            sSQL = sSQL & "VALUES ("
                            sSQL = sSQL & lTreatmentIDMeldaVik
                            Dim iAnamneseItem = lAnamnese(lIndex)
                            sSQL = sSQL & "," & iAnamneseItem
                            sSQL = sSQL & ")"
                            cmd = New OleDbCommand(sSQL _
                                   , con)
                            cmd.ExecuteNonQuery()
                            If lIndex > 234 Then bSondeAsaWarning = True
                        End If
                    Next
                    If Not bSondeAsaWarning Then
                        If lblAnamnese_Value.Content.ToString.Trim <> "" Then
                            Dim lAsa As Integer = 0
                            Try
                                lAsa = lblAnamnese_Value.Content
                            Catch ex As Exception
                                lAsa = 0
                            End Try
                            ' An ASA value of 1 to 4 is stored as 10200 + (5 - ASA). ASA 3 gives
                            ' 10202, which the matrix reader decodes as group 1, B 2, A 2 and
                            ' reads back as 5 - 2 = 3. The same value then sets lAnamneseValue for
                            ' the ASA item.
                            If lAsa > 0 And lAsa < 5 Then
                                Dim iSondeIndex As Integer = 10200 + (5 - lAsa)
                                sSQL = "INSERT INTO AnamnesisMedical(Treatment_ID, Matrix)"
                                sSQL = sSQL & "VALUES ("
                                sSQL = sSQL & lTreatmentIDMeldaVik
                                sSQL = sSQL & "," & iSondeIndex
                                sSQL = sSQL & ")"
                                cmd = New OleDbCommand(sSQL _
                                       , con)
                                cmd.ExecuteNonQuery()
                                bIsItems(8) = True
                                lAnamneseValue = 5800 + lAsa
                            End If
                        End If
                    End If
                End If
                ' Flag 8 is set either here or by the matrix reader when the stored ASA differed
                ' from the label. The item carries lAnamneseValue as its tariff.
                If bIsItems(8) Then
                    sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                    sSQL = sSQL & "VALUES ("
                    sSQL = sSQL & lTreatmentIDMeldaVik
                    sSQL = sSQL & "," & 10000000 ' Aantal elementen
                    sSQL = sSQL & "," & lAnamneseValue ' Asa clasificatie
                    sSQL = sSQL & "," & 0
                    sSQL = sSQL & "," & 0
                    sSQL = sSQL & "," & "''"
                    sSQL = sSQL & ")"
                    cmd = New OleDbCommand(sSQL _
                                       , con)
                    cmd.ExecuteNonQuery()
                End If
                ' If the social text changed and dateAnamnese differs from dateMisc, a second
                ' Treatment dated dateAnamnese is created. lTreatmentIDMeldaVik then refers to it,
                ' so the 5819 item and the PostIt rows below attach to this second treatment.
                If dateAnamnese <> dateMisc And sQuestionsOriginal <> "" Then
                    sSQL = "Select MAX(Treatment_ID) As LastTreatment "
                    sSQL = sSQL & "FROM Treatment"
                    cmd = New OleDbCommand(sSQL _
                                       , con)
                    If (cmd.Connection.State And ConnectionState.Open) = False Then cmd.Connection.Open()
                    If (cmd.Connection.State And ConnectionState.Open) Then
                        Dim dr As OleDbDataReader
                        dr = cmd.ExecuteReader(CommandBehavior.Default)
                        While dr.Read = True
                            If Not IsDBNull(dr("LastTreatment")) Then lTreatmentIDMeldaVik = dr("LastTreatment")
                        End While
                        lTreatmentIDMeldaVik = lTreatmentIDMeldaVik + 1
                        dr.Close()
                    End If

                    sSQL = "INSERT INTO Treatment(Treatment_ID, Patient_ID, Operator_ID, InvoicePrivateOnOperator_ID, InvoiceInsuranceOnOperator_ID, TreatmentDate, InvoicePrivate_ID, InvoiceInsurance_ID, Correction )"
                    sSQL = sSQL & "VALUES ("
                    sSQL = sSQL & lTreatmentIDMeldaVik
                    sSQL = sSQL & ",?"
                    sSQL = sSQL & ",?"
                    sSQL = sSQL & ",?"
                    sSQL = sSQL & ",?"
                    If IsSQLServer Then
                        sSQL = sSQL & ",'" & Strings.Format(dateAnamnese, "MM/dd/yyyy") & "'"
                    Else
                        sSQL = sSQL & ",'" & dateAnamnese.ToShortDateString & "'"
                    End If
                    sSQL = sSQL & "," & "0"
                    sSQL = sSQL & "," & "0"
                    sSQL = sSQL & "," & "0"
                    sSQL = sSQL & ")"
                    cmd = New OleDbCommand(sSQL _
                                           , con)
                    cmd.Parameters.AddWithValue("?", ActivePatient.Patient_ID)
                    cmd.Parameters.AddWithValue("?", ActivePatient.CareProfessional_ID)
                    cmd.Parameters.AddWithValue("?", ActivePatient.CareProfessional_ID)
                    cmd.Parameters.AddWithValue("?", ActivePatient.CareProfessional_ID)
                    cmd.ExecuteNonQuery()
                End If
                If sQuestionsOriginal <> "" Then
                    sSQL = "INSERT INTO Item(Treatment_ID, AmountElementSurfaces, TariffPrivate_ID, AmountPrivate, AmountInsurance, Authorization_Number)"
                    sSQL = sSQL & "VALUES ("
                    sSQL = sSQL & lTreatmentIDMeldaVik
                    sSQL = sSQL & "," & 10000000 ' Aantal elementen
                    sSQL = sSQL & "," & TariffPrivate.Anamnese_Opgeslagen_Datum ' Informatie Anamnese
                    sSQL = sSQL & "," & 0
                    sSQL = sSQL & "," & 0
                    sSQL = sSQL & "," & "''"
                    sSQL = sSQL & ")"
                    cmd = New OleDbCommand(sSQL _
                                           , con)
                    cmd.ExecuteNonQuery()
                End If

                ' Apostrophes are written as "**", the form that the comparison with sQuestions
                ' undoes on the next save.
                If sQuestionsOriginal <> "" Then
                    sSQL = "UPDATE "
                    sSQL = sSQL & "Patient "
                    sQuestionsOriginal = Strings.Replace(sQuestionsOriginal, "'", "**", 1, -1, CompareMethod.Binary)
                    sSQL = sSQL & "SET DetailsAnamnesisSocial = ? "
                    sSQL = sSQL & "WHERE Patient_ID = ?"
                    cmd = New OleDbCommand(sSQL _
                                       , con)
                    cmd.Parameters.AddWithValue("?", sQuestionsOriginal)
                    cmd.Parameters.AddWithValue("?", ActivePatient.Patient_ID)
                    cmd.ExecuteNonQuery()
                End If
            End If

            ' Verwerk PostIt 34 tot en met 39
            If bIsItems(6) Then
                For iIndex = 0 To 5
                    If sItems(iIndex) <> "***" Then
                        sSQL = "INSERT INTO PostIt(Treatment_ID, Element, RichText)"
                        sSQL = sSQL & "VALUES ("
                        sSQL = sSQL & lTreatmentIDMeldaVik
                        sSQL = sSQL & "," & iIndex + 34
                        sSQL = sSQL & ",?"
                        Dim sItemCleaned As String
                        ' An empty text is stored as a single space. The reader trims it back to
                        ' "", so a cleared note matches an empty current value on the next save
                        ' and is not written again.
                        If sItems(iIndex).Trim = "" Then
                            sItems(iIndex) = " "
                        End If
                        sItemCleaned = Strings.Replace(sItems(iIndex), "'", "**", 1, -1, CompareMethod.Binary)
                        sSQL = sSQL & ")"
                        cmd = New OleDbCommand(sSQL _
                               , con)
                        cmd.Parameters.AddWithValue("?", sItemCleaned)
                        cmd.ExecuteNonQuery()
                    End If
                Next
            End If
            ' A label holding an ASA value of 1 to 4 is written to Patient.ASA_ID and shown as the
            ' current ASA. In both branches LastModified_AnamnesisMedical is set to a date plus
            ' the current time of day: dateAnamnese here, and the date read at the start
            ' otherwise.
            If lblAnamnese_Value.Content.ToString.Trim <> "" Then
                Dim lAsa As Integer = 0
                Try
                    lAsa = lblAnamnese_Value.Content
                Catch ex As Exception
                    lAsa = 0
                End Try
                If lAsa > 0 And lAsa < 5 Then
                    sSQL = "UPDATE Patient SET "
                    sSQL = sSQL & "Patient.ASA_ID = "
                    sSQL = sSQL & CInt(lblAnamnese_Value.Content)
                    sSQL = sSQL & " WHERE Patient.Patient_ID = ?"
                    cmd = New OleDbCommand(sSQL _
                                   , con)
                    cmd.Parameters.AddWithValue("?", ActivePatient.Patient_ID)
                    cmd.ExecuteNonQuery()
                    lblAsaCurrent_Value.Content = CInt(lblAnamnese_Value.Content).ToString
                End If
                sSQL = "UPDATE Patient SET "
                sSQL = sSQL & "Patient.LastModified_AnamnesisMedical = "
                If IsSQLServer Then
                    ' The date and time go in as a literal: MM/dd/yyyy for SQL Server, and the
                    ' current culture's short date format otherwise.
                    sSQL = sSQL & "'" & Strings.Format(dateAnamnese, "MM/dd/yyyy") & " " & TimeOfDay.ToLongTimeString & "'"
                Else
                    sSQL = sSQL & "'" & dateAnamnese.ToShortDateString & " " & TimeOfDay.ToLongTimeString & "'"
                End If
                sSQL = sSQL & " WHERE Patient.Patient_ID = ?"
                cmd = New OleDbCommand(sSQL _
                                   , con)
                cmd.Parameters.AddWithValue("?", ActivePatient.Patient_ID)
                cmd.ExecuteNonQuery()

                ' Efficiënter om de volgende coding bij de aanvang van het Patient Anamnese in te voegen
                lblAsaCurrent_Date.Content = "op " & dateAnamnese.ToShortDateString
            Else
                ' Without an ASA value the stored date part is kept, and only the time part is
                ' replaced.
                dateAnamnese = dateLastModified
                sSQL = "UPDATE Patient SET "
                sSQL = sSQL & "Patient.LastModified_AnamnesisMedical = "
                If IsSQLServer Then
                    sSQL = sSQL & "'" & Strings.Format(dateAnamnese, "MM/dd/yyyy") & " " & TimeOfDay.ToLongTimeString & "'"
                Else
                    sSQL = sSQL & "'" & dateAnamnese.ToShortDateString & " " & TimeOfDay.ToLongTimeString & "'"
                End If
                sSQL = sSQL & " WHERE Patient.Patient_ID = ?"
                cmd = New OleDbCommand(sSQL _
                                   , con)
                cmd.Parameters.AddWithValue("?", ActivePatient.Patient_ID)
                cmd.ExecuteNonQuery()
            End If

            ' These two values feed the same-date test at the next save.
            m_dateLastAnamnesis = dateAnamnese
            m_dateLastMisc = dateMisc
            Try
                ' m_dateLastSaved is built from the same date and the current time of day, like
                ' the value just written to LastModified_AnamnesisMedical. The no-change check at
                ' the next save compares the two.
                If Not (Date.TryParse(dateAnamnese.ToShortDateString & " " & TimeOfDay.ToLongTimeString, dateAnamnese)) Then
                    dateAnamnese = Now()
                End If
            Catch ex As Exception
                dateAnamnese = Now()
            End Try
            m_dateLastSaved = dateAnamnese
            RibbonApplicationMenuMenuItem_Save.IsEnabled = False
            RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.IsEnabled = False
            m_bIsSaved = False
            ' The button label reports success, and m_bIsSaved is set to False here just as on the
            ' no-change returns.
            RibbonTab_Tab_Start_Group_Save_RibbonButton_Save.Label = SaveResult_Saved
            If lblAnamnese_Date.Content.ToString <> "niet bepaald" Then
                lblAnamnese_Date.Content = "op " & CurrentPatient.AnamneseDatum_Drasatra & " - wijzigingen zijn opgeslagen"
            End If
            Me.Focus()
        Catch ex As Exception
            ' The Finally below tests lblPatientgegevens against this exact text to keep the error
            ' visible, so both strings must stay identical.
            Dim sMsg As String = "Opslaan van de anamnese in MeldaVik niet gelukt"
            lblPatientgegevens.Content = sMsg
            sMsg = sMsg & NewLine & NewLine & ex.Message
            MsgBox(sMsg, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
        Finally
            ProgressBar.Visibility = Visibility.Hidden
            ProgressBar.Width = 0
            ProgressBar.IsIndeterminate = False
            If lblPatientgegevens.Content.ToString <> "Opslaan van de anamnese in MeldaVik niet gelukt" Then
                lblPatientgegevens.Content = "Opslaan gegevens... gereed"
            End If
            ' Resets the status bar after both success and failure of the outer block.
            lblStatusBarAccesstext.Content = "Gereed"
        End Try

    End Sub

End Class
