' Sends one invitation e-mail from the patient's practice to the patient through CDO over SMTP,
' then passes the patient to SaveMail. SendMail first builds the SMTP configuration from the
' practice fields. Servers whose name contains either of two provider markers get their own
' branch, which rewrites the login name onto a fixed domain. It then loads an HTML or plain-text
' template from the templates folder, fills its placeholders with patient, care-professional, URL,
' send-time and security text, sets sender and recipient, and sends. On failure it shows a dialog,
' and the button chosen there becomes the return value.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.Wpf
Imports Newtonsoft.Json
Imports CDO
Imports ADODB

Partial Public Class MainWindow
	Inherits Window

	''' <summary>
	''' Returns MsgBoxResult.Ok after a successful send and SaveMail. On any exception it returns
	''' the button the user picked: Abort, Retry or Ignore in provider mode, otherwise Retry or
	''' Cancel.
	''' </summary>
	Private Function SendMail(ActivePatient As QuareTix.Request.Patient) As MsgBoxResult
		Dim Result As MsgBoxResult
		' Starts from the module-wide default. The port check below can raise it, but both
		' configuration branches later reassign UseSSL from the practice setting. Until then, this
		' value only decides the status-bar wording.
		Dim UseSSL As Boolean = RalveVioModule.UseSSL
		Dim IsZorgMail As Boolean = False
		Try
			' Example: a port field of "465" parses to 465 and turns SSL on for the status text. A
			' non-numeric port makes CInt throw; the empty Catch swallows that and keeps the
			' default. The same non-numeric value fails again later, inside the main Try.
			If ActivePatient.CurrentPractice_E_Mail_SMTPServerPort.Trim <> "" AndAlso CInt(ActivePatient.CurrentPractice_E_Mail_SMTPServerPort) = 465 Then
				UseSSL = True
			End If
		Catch ex As Exception
		End Try
		If UseSSL Then
			lblStatusBarAccesstext.Content = "Verzenden van beveiligde e-mail aan " & ActivePatient.Aanschrijfnaam
		Else
			lblStatusBarAccesstext.Content = "Verzenden van onbeveiligde e-mail aan " & ActivePatient.Aanschrijfnaam
		End If
		Try
			' Mail, its Configuration and the ADODB Fields collection are one chain. Every setting
			' below is written into ConfigFields and only takes effect after the Update call
			' further down.
			Dim Mail As New CDO.Message
			Dim Config As CDO.Configuration = Mail.Configuration
			Dim ConfigFields As ADODB.Fields = Config.Fields
			ConfigFields("http://schemas.microsoft.com/cdo/configuration/languagecode").Value = "nl-NL"
			ConfigFields("http://schemas.microsoft.com/cdo/configuration/sendusing").Value = CDO.CdoSendUsing.cdoSendUsingPort
			ConfigFields("http://schemas.microsoft.com/cdo/configuration/postusing").Value = CDO.CdoPostUsing.cdoPostUsingPort
			' The connection timeout is in seconds, so a server that does not answer is given up
			' after a minute.
			ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpconnectiontimeout").Value = 60
			ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpaccountname").Value = ActivePatient.CurrentPractice_Name
			Dim SendUserName As String = String.Empty
			Dim Specialty As String
			Dim AtPosition As Integer
			' Provider mode: the lower-cased server name contains either marker substring. The
			' same test is repeated for the body charset and for the From/Sender addresses, so
			' these stay consistent with the login chosen here.
			If InStr(LCase(ActivePatient.CurrentPractice_E_Mail_SMTPServer), "zorgmail") > 0 Or InStr(LCase(ActivePatient.CurrentPractice_E_Mail_SMTPServer), "lifeline") > 0 Then
				SendUserName = ActivePatient.CurrentPractice_E_Mail_SendUserName.Trim
				' The login name is forced onto a fixed domain. If it already contains that
				' domain, it is left unchanged. Otherwise any existing domain is cut off at the
				' first '@' and the fixed one is appended. Example: '@' at index 4 keeps the first
				' four characters. A name without '@' keeps all of its characters.
				If InStr(SendUserName, "@lms.lifeline.nl") = 0 Then
					AtPosition = SendUserName.IndexOf("@")
					If AtPosition > -1 Then
						SendUserName = SendUserName.Substring(0, AtPosition).Trim
					End If
					SendUserName &= "@lms.lifeline.nl"
				End If
				' A non-numeric port throws here inside the main Try, before IsZorgMail is set, so
				' the user sees the generic error dialog rather than the provider one. A blank
				' port falls back to 465.
				If ActivePatient.CurrentPractice_E_Mail_SMTPServerPort.Trim <> "" Then
					ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpserverport").Value = CInt(ActivePatient.CurrentPractice_E_Mail_SMTPServerPort)
				Else
					ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpserverport").Value = 465
				End If
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpserver").Value = ActivePatient.CurrentPractice_E_Mail_SMTPServer
				UseSSL = ActivePatient.CurrentPractice_UseSSL
				If UseSSL Then
					ConfigFields("http://schemas.microsoft.com/cdo/configuration/nntpusessl").Value = True
					ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpusessl").Value = True
				Else
					ConfigFields("http://schemas.microsoft.com/cdo/configuration/nntpusessl").Value = False
					ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpusessl").Value = False
				End If
				' The reply, login and sender address all use the rewritten name, so they match
				' the From and Sender headers set before sending.
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/senduserreplyemailaddress").Value = """" & SendUserName & """"
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate").Value = CDO.CdoProtocolsAuthentication.cdoBasic
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/sendusername").Value = SendUserName
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/sendpassword").Value = ActivePatient.CurrentPractice_E_Mail_SendPassword
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/sendemailaddress").Value = """" & ActivePatient.CurrentPractice_Name & """ <" & SendUserName & ">"
				' Set only after every provider setting has been written. The Catch block relies
				' on it to choose the three-button dialog.
				IsZorgMail = True
			Else
				' Standard mode: the practice address is used for reply and envelope sender, and
				' the raw login name is sent unchanged. With a blank port, no port field is
				' written and CDO's default port applies.
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/senduserreplyemailaddress").Value = """" & ActivePatient.CurrentPractice_Email & """"
				If ActivePatient.CurrentPractice_E_Mail_SMTPServerPort.Trim <> "" Then
					ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpserverport").Value = CInt(ActivePatient.CurrentPractice_E_Mail_SMTPServerPort)
				End If
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpserver").Value = ActivePatient.CurrentPractice_E_Mail_SMTPServer
				UseSSL = ActivePatient.CurrentPractice_UseSSL
				If UseSSL Then
					ConfigFields("http://schemas.microsoft.com/cdo/configuration/nntpusessl").Value = True
					ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpusessl").Value = True
				Else
					ConfigFields("http://schemas.microsoft.com/cdo/configuration/nntpusessl").Value = False
					ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpusessl").Value = False
				End If
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate").Value = CDO.CdoProtocolsAuthentication.cdoBasic
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/sendusername").Value = ActivePatient.CurrentPractice_E_Mail_SendUserName
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/sendpassword").Value = ActivePatient.CurrentPractice_E_Mail_SendPassword
				ConfigFields("http://schemas.microsoft.com/cdo/configuration/sendemailaddress").Value = """" & ActivePatient.CurrentPractice_E_Mail_SendUserName & """ <" & ActivePatient.CurrentPractice_Email & ">"
			End If
			' Commits the field changes; without Update, CDO would ignore the values written
			' above.
			ConfigFields.Update()
			Mail.Configuration = Config

			' If no template whose name starts with the unaccented spelling is found, the
			' accented-spelling file names are used instead. Either way, the choice of file
			' depends on IsHTML and on whether the patient has an activation URL. A missing file
			' throws and reaches the error dialog.
			If Directory.GetFiles(RalveVioModule.GetCurrentPath_Templates, "RalveVio Email naar patient*").Length = 0 Then
				If RalveVioModule.IsHTML Then
					If ActivePatient.ActivationUrl <> "" Then
						' CreateMHTMLBody loads the local .htm file as the HTML body, with style
						' sheets suppressed.
						Mail.CreateMHTMLBody(RalveVioModule.GetCurrentPath_Templates & "RalveVio Email naar patiënt nieuw.htm", CDO.CdoMHTMLFlags.cdoSuppressStyleSheets, Nothing, Nothing)
						Mail.Subject = ActivePatient.CurrentPractice_Name & ": verzoek MijnMedicijn te activeren"
					Else
						Mail.CreateMHTMLBody(RalveVioModule.GetCurrentPath_Templates & "RalveVio Email naar patiënt bestaand.htm", CDO.CdoMHTMLFlags.cdoSuppressStyleSheets, Nothing, Nothing)
						Mail.Subject = ActivePatient.CurrentPractice_Name & ": verzoek invullen gezondheidsvragenlijst"
					End If
				ElseIf ActivePatient.ActivationUrl <> "" Then
					Mail.TextBody = My.Computer.FileSystem.ReadAllText(RalveVioModule.GetCurrentPath_Templates & "RalveVio Email naar patiënt nieuw.txt", System.Text.Encoding.UTF8)
					Mail.Subject = ActivePatient.CurrentPractice_Name & ": verzoek MijnMedicijn account te activeren"
				Else
					Mail.TextBody = My.Computer.FileSystem.ReadAllText(RalveVioModule.GetCurrentPath_Templates & "RalveVio Email naar patiënt bestaand.txt", System.Text.Encoding.UTF8)
					Mail.Subject = ActivePatient.CurrentPractice_Name & ": verzoek invullen gezondheidsvragenlijst"
				End If
			ElseIf RalveVioModule.IsHTML Then
				If ActivePatient.ActivationUrl <> "" Then
					Mail.CreateMHTMLBody(RalveVioModule.GetCurrentPath_Templates & "RalveVio Email naar patient nieuw.htm", CDO.CdoMHTMLFlags.cdoSuppressStyleSheets, Nothing, Nothing)
					Mail.Subject = ActivePatient.CurrentPractice_Name & ": verzoek MijnMedicijn te activeren"
				Else
					Mail.CreateMHTMLBody(RalveVioModule.GetCurrentPath_Templates & "RalveVio Email naar patient bestaand.htm", CDO.CdoMHTMLFlags.cdoSuppressStyleSheets, Nothing, Nothing)
					Mail.Subject = ActivePatient.CurrentPractice_Name & ": verzoek invullen gezondheidsvragenlijst"
				End If
			ElseIf ActivePatient.ActivationUrl <> "" Then
				Mail.TextBody = My.Computer.FileSystem.ReadAllText(RalveVioModule.GetCurrentPath_Templates & "RalveVio Email naar patient nieuw.txt", System.Text.Encoding.UTF8)
				Mail.Subject = ActivePatient.CurrentPractice_Name & ": verzoek MijnMedicijn account te activeren"
			Else
				Mail.TextBody = My.Computer.FileSystem.ReadAllText(RalveVioModule.GetCurrentPath_Templates & "RalveVio Email naar patient bestaand.txt", System.Text.Encoding.UTF8)
				Mail.Subject = ActivePatient.CurrentPractice_Name & ": verzoek invullen gezondheidsvragenlijst"
			End If

			' Starts as the raw specialty. With a blank activation URL and one of the three
			' physician specialties, the empty Case below keeps this raw value.
			Specialty = ActivePatient.CareProfessional_Specialty
			' A non-blank activation URL maps the specialty to a practice noun; otherwise it maps
			' to a role noun. Example: "Parodontoloog" becomes "Tandartspraktijk" or "Tandarts",
			' and the body gets the lower-cased form. Unlisted specialties fall to the Case Else
			' default.
			If ActivePatient.ActivationUrl <> "" Then
				Select Case ActivePatient.CareProfessional_Specialty.ToLower
					Case "tandarts", "parodontoloog", "endodontoloog", "pedodontoloog", "implantoloog", "gnatholoog"
						Specialty = "Tandartspraktijk"
					Case "orthodontist"
						Specialty = "Orthodontiepraktijk"
					Case "revalidatie arts", "medisch specialist", "mka - chirurg"
						Specialty = "Artsenpraktijk"
					Case "mondhygienist", "mondhygieniste", "mondhygiënist"
						Specialty = "Mondhygiënistenpraktijk"
					Case Else
						Specialty = "Mondzorgpraktijk"
				End Select
			Else
				Select Case ActivePatient.CareProfessional_Specialty.ToLower
					Case "tandarts", "parodontoloog", "endodontoloog", "pedodontoloog", "implantoloog", "gnatholoog"
						Specialty = "Tandarts"
					Case "orthodontist"
						Specialty = "Orthodontist"
					Case "revalidatie arts", "medisch specialist", "mka - chirurg"
					Case "mondhygienist", "mondhygieniste", "mondhygiënist"
						Specialty = "Mondhygiënist"
					Case Else
						Specialty = "Mondzorgverzorgende"
				End Select
			End If

			' Only the body part matching the loaded template is filled. The charset is set to
			' UTF-8 after the body exists, so that the accented replacement text is encoded
			' correctly.
			If RalveVioModule.IsHTML Then
				If InStr(LCase(ActivePatient.CurrentPractice_E_Mail_SMTPServer), "zorgmail") > 0 Or InStr(LCase(ActivePatient.CurrentPractice_E_Mail_SMTPServer), "lifeline") > 0 Then
					Mail.BodyPart.Charset = "utf-8"
					Mail.TextBodyPart.Charset = "utf-8"
					Mail.HTMLBodyPart.Charset = "utf-8"
				Else
					Mail.BodyPart.Charset = "utf-8"
					Mail.TextBodyPart.Charset = "utf-8"
					Mail.HTMLBodyPart.Charset = "utf-8"
				End If
				' Only an exact lower-case "f" selects the female salutation. Any other value,
				' including "F" or blank, gets the male form.
				If ActivePatient.Gender = "f" Then
					' Each placeholder is replaced in both its entity-encoded and its literal
					' form, so it is found however the template stored the angle brackets.
					Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;aanhef&gt;", " mevrouw " & ActivePatient.Aanschrijfnaam)
					Mail.HTMLBody = Replace(Mail.HTMLBody, "<aanhef>", " mevrouw " & ActivePatient.Aanschrijfnaam)
				Else
					Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;aanhef&gt;", " heer " & ActivePatient.Aanschrijfnaam)
					Mail.HTMLBody = Replace(Mail.HTMLBody, "<aanhef>", " heer " & ActivePatient.Aanschrijfnaam)
				End If
				Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;specialty&gt;", Specialty.ToLower)
				Mail.HTMLBody = Replace(Mail.HTMLBody, "<specialty>", Specialty.ToLower)
				Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;afsluiting&gt;", ActivePatient.CareProfessional_Initials & " " & ActivePatient.CareProfessional_LastName & ", " & ActivePatient.CareProfessional_Specialty)
				Mail.HTMLBody = Replace(Mail.HTMLBody, "<afsluiting>", ActivePatient.CareProfessional_Initials & " " & ActivePatient.CareProfessional_LastName & ", " & ActivePatient.CareProfessional_Specialty)
				' First match wins. A non-blank activation URL that matches no activation marker
				' is appended at the end, and the reminder markers are then skipped in this chain.
				' The reminder URL is used only when no activation marker matched and the
				' activation URL is blank.
				If InStr(Mail.HTMLBody, "https://activationurl/") <> 0 Then
					Mail.HTMLBody = Replace(Mail.HTMLBody, "https://activationurl/", ActivePatient.ActivationUrl)
				ElseIf InStr(Mail.HTMLBody, "GEZONDHEIDS-VRAGENLIJSTEN") <> 0 Then
					Mail.HTMLBody = Replace(Mail.HTMLBody, "GEZONDHEIDS-VRAGENLIJSTEN", ActivePatient.ActivationUrl)
				ElseIf ActivePatient.ActivationUrl.Trim <> "" Then
					Mail.HTMLBody = Mail.HTMLBody & vbCrLf & "ACCOUNT ACTIVEREN(" & ActivePatient.ActivationUrl & ")"
				ElseIf InStr(Mail.HTMLBody, "https://reminderurl/") <> 0 Then
					Mail.HTMLBody = Replace(Mail.HTMLBody, "https://reminderurl/", ActivePatient.ReminderUrl)
				ElseIf InStr(Mail.HTMLBody, "&lt;ANAMNESE INVULLEN&gt;") <> 0 Then
					Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;ANAMNESE INVULLEN&gt;", ActivePatient.ReminderUrl)
				ElseIf InStr(Mail.HTMLBody, "<ANAMNESE INVULLEN>") <> 0 Then
					Mail.HTMLBody = Replace(Mail.HTMLBody, "<ANAMNESE INVULLEN>", ActivePatient.ReminderUrl)
				ElseIf ActivePatient.ReminderUrl.Trim <> "" Then
					Mail.HTMLBody = Mail.HTMLBody & vbCrLf & "ANAMNESE INVULLEN(" & ActivePatient.ReminderUrl & ")"
				End If
				' The send date and time are formatted with the current culture, and Now is read
				' again for each call.
				Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;verzenddatum&gt;", "Verzenddatum: " & Now.ToLongDateString & " om " & Now.ToShortTimeString)
				Mail.HTMLBody = Replace(Mail.HTMLBody, "<verzenddatum>", "Verzenddatum: " & Now.ToLongDateString & " om " & Now.ToShortTimeString)
				' UseSSL here is the practice setting assigned during configuration, not the
				' port-based value from the start.
				If UseSSL Then
					Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;beveiliging&gt;", "Deze e-mail is beveiligd verzonden via TLS 1.2")
					Mail.HTMLBody = Replace(Mail.HTMLBody, "<beveiliging>", "Deze e-mail is beveiligd verzonden via TLS 1.2")
				Else
					Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;beveiliging&gt;", "")
					Mail.HTMLBody = Replace(Mail.HTMLBody, "<beveiliging>", "")
				End If
				' This second pass runs after the URL chain. Any activation or reminder marker
				' still left is replaced here, even one the chain skipped because an earlier
				' branch matched.
				Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;specialty&gt;", Specialty.ToLower)
				Mail.HTMLBody = Replace(Mail.HTMLBody, "<specialty>", Specialty.ToLower)
				Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;afsluiting&gt;", ActivePatient.CareProfessional_Initials & " " & ActivePatient.CareProfessional_LastName & ", " & ActivePatient.CareProfessional_Specialty)
				Mail.HTMLBody = Replace(Mail.HTMLBody, "<afsluiting>", ActivePatient.CareProfessional_Initials & " " & ActivePatient.CareProfessional_LastName & ", " & ActivePatient.CareProfessional_Specialty)
				Mail.HTMLBody = Replace(Mail.HTMLBody, "https://activationurl/", ActivePatient.ActivationUrl)
				Mail.HTMLBody = Replace(Mail.HTMLBody, "https://reminderurl/", ActivePatient.ReminderUrl)
				Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;verzenddatum&gt;", "Verzenddatum: " & Now.ToLongDateString & " om " & Now.ToShortTimeString)
				Mail.HTMLBody = Replace(Mail.HTMLBody, "<verzenddatum>", "Verzenddatum: " & Now.ToLongDateString & " om " & Now.ToShortTimeString)
				If UseSSL Then
					Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;beveiliging&gt;", "Deze e-mail is beveiligd verzonden via TLS 1.2")
					Mail.HTMLBody = Replace(Mail.HTMLBody, "<beveiliging>", "Deze e-mail is beveiligd verzonden via TLS 1.2")
				Else
					Mail.HTMLBody = Replace(Mail.HTMLBody, "&lt;beveiliging&gt;", "")
					Mail.HTMLBody = Replace(Mail.HTMLBody, "<beveiliging>", "")
				End If
			Else
				' The plain-text path mirrors the HTML path on TextBody. Its list marker carries
				' literal angle brackets, and appended URLs go on their own line instead of in
				' parentheses.
				If InStr(LCase(ActivePatient.CurrentPractice_E_Mail_SMTPServer), "zorgmail") > 0 Or InStr(LCase(ActivePatient.CurrentPractice_E_Mail_SMTPServer), "lifeline") > 0 Then
					Mail.BodyPart.Charset = "utf-8"
					Mail.TextBodyPart.Charset = "utf-8"
				Else
					Mail.BodyPart.Charset = "utf-8"
					Mail.TextBodyPart.Charset = "utf-8"
				End If
				If ActivePatient.Gender = "f" Then
					Mail.TextBody = Replace(Mail.TextBody, "&lt;aanhef&gt;", " mevrouw " & ActivePatient.Aanschrijfnaam)
					Mail.TextBody = Replace(Mail.TextBody, "<aanhef>", " mevrouw " & ActivePatient.Aanschrijfnaam)
				Else
					Mail.TextBody = Replace(Mail.TextBody, "&lt;aanhef&gt;", " heer " & ActivePatient.Aanschrijfnaam)
					Mail.TextBody = Replace(Mail.TextBody, "<aanhef>", " heer " & ActivePatient.Aanschrijfnaam)
				End If
				Mail.TextBody = Replace(Mail.TextBody, "&lt;specialty&gt;", Specialty.ToLower)
				Mail.TextBody = Replace(Mail.TextBody, "<specialty>", Specialty.ToLower)
				Mail.TextBody = Replace(Mail.TextBody, "&lt;afsluiting&gt;", ActivePatient.CareProfessional_Initials & " " & ActivePatient.CareProfessional_LastName & ", " & ActivePatient.CareProfessional_Specialty)
				Mail.TextBody = Replace(Mail.TextBody, "<afsluiting>", ActivePatient.CareProfessional_Initials & " " & ActivePatient.CareProfessional_LastName & ", " & ActivePatient.CareProfessional_Specialty)
				If InStr(Mail.TextBody, "https://activationurl/") <> 0 Then
					Mail.TextBody = Replace(Mail.TextBody, "https://activationurl/", ActivePatient.ActivationUrl)
				ElseIf InStr(Mail.TextBody, "<GEZONDHEIDS-VRAGENLIJSTEN>") <> 0 Then
					Mail.TextBody = Replace(Mail.TextBody, "<GEZONDHEIDS-VRAGENLIJSTEN>", ActivePatient.ActivationUrl)
				ElseIf ActivePatient.ActivationUrl.Trim <> "" Then
					Mail.TextBody = Mail.TextBody & vbCrLf & "ACCOUNT ACTIVEREN:" & vbCrLf & ActivePatient.ActivationUrl & ""
				ElseIf InStr(Mail.TextBody, "https://reminderurl/") <> 0 Then
					Mail.TextBody = Replace(Mail.TextBody, "https://reminderurl/", ActivePatient.ReminderUrl)
				ElseIf InStr(Mail.TextBody, "<ANAMNESE INVULLEN>") <> 0 Then
					Mail.TextBody = Replace(Mail.TextBody, "<ANAMNESE INVULLEN>", ActivePatient.ReminderUrl)
				ElseIf ActivePatient.ReminderUrl.Trim <> "" Then
					Mail.TextBody = Mail.TextBody & vbCrLf & "ANAMNESE INVULLEN:" & vbCrLf & ActivePatient.ReminderUrl & ""
				End If
				Mail.TextBody = Replace(Mail.TextBody, "&lt;verzenddatum&gt;", "Verzenddatum: " & Now.ToLongDateString & " om " & Now.ToShortTimeString)
				Mail.TextBody = Replace(Mail.TextBody, "<verzenddatum>", "Verzenddatum: " & Now.ToLongDateString & " om " & Now.ToShortTimeString)
				If UseSSL Then
					Mail.TextBody = Replace(Mail.TextBody, "&lt;beveiliging&gt;", "Deze e-mail is beveiligd verzonden via TLS 1.2")
					Mail.TextBody = Replace(Mail.TextBody, "<beveiliging>", "Deze e-mail is beveiligd verzonden via TLS 1.2")
				Else
					Mail.TextBody = Replace(Mail.TextBody, "&lt;beveiliging&gt;", "")
					Mail.TextBody = Replace(Mail.TextBody, "<beveiliging>", "")
				End If
			End If

			' In provider mode, From and Sender use the rewritten login name. Otherwise they use
			' the practice address. In both cases the recipient is quoted initials plus salutation
			' name.
			If InStr(LCase(ActivePatient.CurrentPractice_E_Mail_SMTPServer), "zorgmail") > 0 Or InStr(LCase(ActivePatient.CurrentPractice_E_Mail_SMTPServer), "lifeline") > 0 Then
				Mail.From = """" & ActivePatient.CurrentPractice_Name & """ <" & SendUserName & ">"
				Mail.To = """" & ActivePatient.Initials & " " & ActivePatient.Aanschrijfnaam & """ <" & ActivePatient.EMail & ">"
				Mail.Sender = """" & ActivePatient.CurrentPractice_Name & """ <" & SendUserName & ">"
			Else
				Mail.From = """" & ActivePatient.CurrentPractice_Name & """ <" & ActivePatient.CurrentPractice_Email & ">"
				Mail.To = """" & ActivePatient.Initials & " " & ActivePatient.Aanschrijfnaam & """ <" & ActivePatient.EMail & ">"
				Mail.Sender = """" & ActivePatient.CurrentPractice_Name & """ <" & ActivePatient.CurrentPractice_Email & ">"
			End If
			' Commits the header fields before Send.
			Mail.Fields.Update()
			Mail.Send()
			Mail = Nothing
			Config = Nothing
			ConfigFields = Nothing
			' Runs only after Send returns without an exception. An exception raised by SaveMail
			' is handled by the same Catch as a send failure.
			SaveMail(ActivePatient)
			Result = MsgBoxResult.Ok
		Catch ex As Exception
			' The status bar shows the message without a period. Only the dialog text gets the
			' period and the details.
			Dim ErrorMessage As String = "Verbinden met de mail server niet gelukt"
			lblStatusBarAccesstext.Content = ErrorMessage
			ErrorMessage &= "."
			' In provider mode, Exit Try skips the generic dialog below. DefaultButton3 makes
			' Ignore the default button.
			If IsZorgMail Then
				ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine & ex.Message
				ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine
				ErrorMessage = ErrorMessage & "Patiënt: " & ActivePatient.Patient_ID.ToString & " - " & ActivePatient.FirstName & " " & ActivePatient.LastName & " - " & ActivePatient.Birthdate
				ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine
				ErrorMessage &= "ZorgMail is voor deze verzending bij deze patiënt ingesteld, maar niet beschikbaar."
				ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine
				ErrorMessage &= "Als deze fout vaker optreedt kan in de instellingen van de praktijk de standaard verwijzing voor ZorgMail aan de patiënt worden ontvinkt."
				ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine
				ErrorMessage &= " - Opnieuw = Nogmaals een e-mail aan de volgende patiënt proberen te verzenden, inclusief die aan ZorgMail."
				ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine
				ErrorMessage &= " - Negeren = Nogmaals een e-mail aan de volgende patiënt proberen te verzenden, maar NIET die via ZorgMail."
				ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine
				ErrorMessage &= " - Afbreken = Stoppen met verzenden van alle overige e-mails."
				Result = MsgBox(ErrorMessage, MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton3 Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
				Exit Try
			End If
			' Generic failure text: exception message, patient identification, then a Retry/Cancel
			' choice whose result is returned unchanged.
			ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine & ex.Message
			ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine
			ErrorMessage = ErrorMessage & "Patiënt: " & ActivePatient.Patient_ID.ToString & " - " & ActivePatient.FirstName & " " & ActivePatient.LastName & " - " & ActivePatient.Birthdate
			ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine
			ErrorMessage &= "Als deze fout vaker optreedt moet in de instellingen van de praktijk de standaard e-mail worden gecontroleerd."
			ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine
			ErrorMessage &= " - Opnieuw = Nogmaals een mail aan de volgende patiënt proberen te verzenden."
			ErrorMessage = ErrorMessage & Environment.NewLine & Environment.NewLine
			ErrorMessage &= " - Annuleren = Stoppen met verzenden van alle overige e-mails."
			Result = MsgBox(ErrorMessage, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
		End Try
		' Result is assigned on every path: Ok after a successful send, or the button the user
		' chose in the dialog.
		Return Result
	End Function

End Class
