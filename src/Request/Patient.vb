' Patient data is held together with its care professional and practice, and the anamnese date and
' e-mail sent/received dates, all kept as text, decide whether a new invitation e-mail is due.
' Each of EMailToSent, EMailToRecieved and EMailDescription reads the same three date strings
' against a month window (DelayTimeInMonths) and a week window (DelayTimeInMonths_EMail).
' EMailToSent and EMailToRecieved also store their answer in EMail2Send or EMailRecieved as a side
' effect. The methods need no particular call order and do not depend on one another.
Namespace Request
    Public Class Patient
        Public Property CurrentPractice_UseSSL As Boolean
        Public Property PracticeAgb As String
        Public Property BSN As String
        Public Property BsnHashed As String
        Public Property BsnHashedURL As String
        Public Property PatientNr As String
        Public Property MeldaVikNr As String
        ''' <summary>
        ''' Dates below are kept as strings and parsed with DateTime.TryParse under the current
        ''' culture, so empty or free-text values simply count as "no date".
        ''' </summary>
        Public Property Patient_ID As Integer

        Public Property Gender As String
        Public Property Geslacht As String
        Public Property Birthdate As String
        Public Property Height As String
        Public Property Weight As String
        Public Property Initials As String
        Public Property FirstName As String
        Public Property Particle As String
        Public Property LastName As String
        Public Property PartnerName As String
        Public Property VekisCode As String
        Public Property Address As String
        Public Property PostalCode As String
        Public Property City As String
        Public Property Country As String
        Public Property Aanschrijfnaam As String
        Public Property InformatieDatum As String
        Public Property PatientStatus As String
        Public Property EMail As String
        Public Property EMail_Type As String
        Public Property EMail_Verzonden As String
        Public Property EMail_HasBeenSent As String
        Public Property EMail_HasBeenRecieved As String
        Public Property ActivationUrl As String
        Public Property ReminderUrl As String
        Public Property StatusActivated As String
        Public Property AnamneseDatum As String
        Public Property AnamneseDatum_Drasatra As String
        Public Property AnamneseLijstScore_Met As String
        Public Property AnamneseLijstScore_Zonder As String
        Public Property MedicalInfo As String
        Public Property DetailsAnamnesisMedical As String
        Public Property DetailsAnamnesisSocial As String
        Public Property MTI As String
        Public Property CovidResult As String
        Public Property Token As String
        Public Property CareProfessional_ID As Integer
        Public Property CareProfessional_Initials As String
        Public Property CareProfessional_LastName As String
        Public Property CareProfessional_BigNumber As String
        Public Property CareProfessional_AgbCode As String
        Public Property CareProfessional_Specialty As String
        Public Property CurrentPractice_Name As String
        Public Property CurrentPractice_Email As String
        Public Property CurrentPractice_E_Mail_SMTPServerPort As String
        Public Property CurrentPractice_E_Mail_SMTPServer As String
        Public Property CurrentPractice_E_Mail_SendUserName As String
        Public Property CurrentPractice_E_Mail_SendPassword As String
        ''' <summary>
        ''' Set by EMailToSent, so it is only current after that method has run.
        ''' </summary>
        Public Property EMail2Send As Boolean
        ''' <summary>
        ''' Set by EMailToRecieved, so it is only current after that method has run.
        ''' </summary>
        Public Property EMailRecieved As Boolean
        ''' <summary>
        ''' These start as String.Empty rather than Nothing, so callers can concatenate or compare
        ''' them without a null check.
        ''' </summary>
        Public Property PostIt_Klacht34 As String = String.Empty
        Public Property PostIt_Complicatie35 As String = String.Empty
        Public Property PostIt_Behandelaar36 As String = String.Empty
        Public Property PostIt_Probleem37 As String = String.Empty
        Public Property PostIt_Medicijn38 As String = String.Empty
        Public Property PostIt_NietGevraagd39 As String = String.Empty

        Public Function EMailToSent() As Boolean
            Try
                Dim Anamnesedate As DateTime
                If DateTime.TryParse(AnamneseDatum, Anamnesedate) Then
                    ' An anamnese newer than DelayTimeInMonths months ago means no e-mail, and the
                    ' method returns at once; an unparseable date falls through to the e-mail
                    ' check.
                    If Anamnesedate > DateAdd(DateInterval.Month, -DelayTimeInMonths, Now) Then
                        EMail2Send = False
                    Else
                        EMail2Send = True
                    End If
                    ' No e-mail is needed while the anamnese is still valid.
                    If Not EMail2Send Then Return EMail2Send
                End If

                ' Anamnesedate is reused for the sent date. DelayTimeInMonths_EMail is applied as
                ' a number of weeks, so an e-mail is due only once the last send is older than
                ' that many weeks.
                If DateTime.TryParse(EMail_HasBeenSent, Anamnesedate) Then
                    EMail2Send = Anamnesedate < DateAdd(DateInterval.WeekOfYear, -DelayTimeInMonths_EMail, Now)
                Else
                    ' No parseable sent date (never sent or a status text) means an e-mail is due.
                    EMail2Send = True
                End If
            Catch ex As Exception
                ' Any failure defaults to sending.
                EMail2Send = True
            End Try
            Return EMail2Send
        End Function

        Public Function EMailToRecieved() As Boolean
            Try
                Dim Anamnesedate As DateTime
                If DateTime.TryParse(AnamneseDatum, Anamnesedate) Then
                    ' Here a recent anamnese counts as received and returns True at once, the
                    ' reverse of EMailToSent.
                    If Anamnesedate > DateAdd(DateInterval.Month, -DelayTimeInMonths, Now) Then
                        EMailRecieved = True
                    Else
                        EMailRecieved = False
                    End If
                    If EMailRecieved Then Return EMailRecieved
                End If

                If DateTime.TryParse(EMail_HasBeenRecieved, Anamnesedate) Then
                    ' Received is True only while the received date lies within the last
                    ' DelayTimeInMonths_EMail weeks; a missing or unparseable date and any
                    ' exception also give True.
                    EMailRecieved = Anamnesedate > DateAdd(DateInterval.WeekOfYear, -DelayTimeInMonths_EMail, Now)
                Else
                    EMailRecieved = True
                End If
            Catch ex As Exception
                EMailRecieved = True
            End Try
            Return EMailRecieved
        End Function

        Public Function EMailDescription() As String
            Try

                Dim Anamnesedate As DateTime
                ' Assigning to EMailDescription sets the return value, but only the
                ' recent-anamnese case returns it here; otherwise the branches below decide the
                ' text.
                If DateTime.TryParse(AnamneseDatum, Anamnesedate) Then
                    Dim Datechecked As Boolean = Anamnesedate > DateAdd(DateInterval.Month, -DelayTimeInMonths, Now)
                    If Datechecked Then
                        ' DateDiff counts calendar-month boundaries crossed, so if
                        ' DelayTimeInMonths were 12 and the anamnese three boundaries back, the
                        ' text says 12 + 1 - 3 = 10 months remain.
                        EMailDescription = "Anamnese nog " & (DelayTimeInMonths + 1 - DateDiff(DateInterval.Month, Anamnesedate, Now)).ToString & " maanden geldig"
                    Else
                        EMailDescription = "Nieuwe anamnese (meer dan " & DelayTimeInMonths.ToString & " maanden oud)"
                    End If
                    If Datechecked Then Return EMailDescription
                End If

                ' A parseable sent date takes precedence over a received date; both use the same
                ' week window as EMailToSent.
                If DateTime.TryParse(EMail_HasBeenSent, Anamnesedate) Then
                    If Anamnesedate < DateAdd(DateInterval.WeekOfYear, -DelayTimeInMonths_EMail, Now) Then
                        Return "E-mail (meer dan " & DelayTimeInMonths_EMail.ToString & " weken oud)"
                    Else
                        Return "E-mail geldig (" & DelayTimeInMonths_EMail.ToString & " weken)"
                    End If
                ElseIf DateTime.TryParse(EMail_HasBeenRecieved, Anamnesedate) Then
                    If Anamnesedate < DateAdd(DateInterval.WeekOfYear, -DelayTimeInMonths_EMail, Now) Then
                        Return "Uitnodiging (meer dan " & DelayTimeInMonths_EMail.ToString & " weken oud)"
                    Else
                        Return "Uitnodiging recent (" & DelayTimeInMonths_EMail.ToString & " weken)"
                    End If
                ElseIf EMail_HasBeenSent = "Patiënt geen e-mail" Then
                    Return "n.v.t."
                ElseIf EMail_HasBeenSent = "Patiënt niet akkoord" Then
                    Return "n.v.t."
                ElseIf EMail_HasBeenSent = "Praktijk niet toegevoegd" Then
                    Return "n.v.t."
                ElseIf EMail_HasBeenRecieved = "-" Then
                    Return "Uitnodiging"
                Else
                    Return "n.v.t."
                End If
            Catch ex As Exception
                ' Any exception yields "?" rather than propagating to the caller.
                Return "?"
            End Try
        End Function

    End Class
End Namespace
