' Keeps the program's shared settings and session state in one module, and adds a few string
' helpers. At module start the field initializer calls CurrentPath_Database. It picks the registry
' path, builds the OLE DB connection string, chooses test or production mode from the database
' path and derives the working folders. InitilizeAll relies on that result: it reads the web
' service addresses and display options under the value names for the chosen mode, finds the help
' file and opens the shared connection that GetCurrentVersionMeldaVik queries.
' ShowWebsite_RalveVio combines the resolved API address, a token and CurrentPatient to check a
' practice, then probes the login site through IsValidUrl.
Imports System.Data.OleDb
Imports System.Net
Imports Microsoft.Win32
Imports System.IO
Imports QuareTix.Request
Imports System.Windows
Imports Newtonsoft.Json.Linq

Module RalveVioModule
    Public Const URL_RalveVio_WebSite As String = "http://www.ralvevio.example"
    ''' <summary>
    ''' A one-character string holding a double quote, for building text that has to contain quotes.
    ''' </summary>
    Public Const vbDblQuote As String = """"

    ''' <summary>
    ''' The test and production defaults hold the same address, so the mode only changes which
    ''' registry value names InitilizeAll reads; these constants apply when those values are missing
    ''' or blank.
    ''' </summary>
    Private Const URL_RalveVio_Api_Test As String = "https://api.drasatra.example/"
    Private Const URL_RalveVio_Api_Productie As String = "https://api.drasatra.example/"

    Private Const URL_RalveVio_PracticeAdmin_Test As String = "https://dental.drasatra.example/"
    Private Const URL_RalveVio_PracticeAdmin_Productie As String = "https://dental.drasatra.example/"

    ''' <summary>
    ''' Session objects reached through the Friend properties below; this module itself only reads
    ''' CurrentPatient, in ShowWebsite_RalveVio.
    ''' </summary>
    Private _CurrentToken As String
    Private _CurrentPatient As Request.Patient
    Private _CurrentPractice As Request.Praktijk
    Private _CurrentBehandelaar As Request.Behandelaar
    Private _CurrentHistorie As Request.Historie
    Private _CurrentTarieven As Request.Tarieven
    Private ReadOnly _CurrentAnamnese As Request.Anamnese
    Private ReadOnly _CurrentMedicijn As Request.Medicijn


    ''' <summary>
    ''' Shared connection: InitilizeAll creates and opens it, and GetCurrentVersionMeldaVik reopens
    ''' it when it is closed.
    ''' </summary>
    Public con As OleDbConnection = Nothing
    ''' <summary>
    ''' Set to True by CurrentPath_Database only when the registered database name contains ".mdf";
    ''' that function never sets it back to False.
    ''' </summary>
    Dim m_bIsSQLServer As Boolean = False
    ''' <summary>
    ''' Stays True until the Finally block of InitilizeAll runs, whether or not the registry reads
    ''' there succeeded.
    ''' </summary>
    Dim m_bIsLoading As Boolean = True
    Private m_bIsProduction As Boolean = False
    Private m_bIsHighDPI As Boolean = False
    Private m_bIsAdmin As Boolean = False
    ''' <summary>
    ''' Cache filled by GetCurrentVersionMeldaVik and returned by CurrentVersionMeldaVik; it is 0
    ''' until that query has run, and also when the query finds no row.
    ''' </summary>
    Private m_lCurrentVersionMeldaVik As Long = 0
    ''' <summary>
    ''' The database file name as registered; for SQL Server, CurrentPath_Database swaps
    ''' "MeldaVikSQL.mdf" for the "MeldaVikSQL.ini" file in the same folder.
    ''' </summary>
    Dim m_strCurrentDatabaseNameAndDirectory As String = String.Empty
    Dim m_strAppTitle As String = "MeldaVik drasatra | dental"
    Dim m_strRegistryPath As String = String.Empty
    Private m_strPathHelpFile As String = String.Empty
    Private m_strUserProfile_AppData_Directory_Temp As String = String.Empty
    Private m_bUseSSL As Boolean = True

    Private m_bOpenInSeparateWindow As Boolean = False
    Private m_bIsHTML As Boolean = True
    ''' <summary>
    ''' These defaults of 5 and 1 stay in effect unless InitilizeAll finds non-blank registry values
    ''' for the current mode.
    ''' </summary>
    Private m_iDelayTimeInMonths As Integer = 5
    Private m_iDelayTimeInMonths_EMail As Integer = 1

    ''' <summary>
    ''' Built by CurrentPath_Database and exposed as CurrentConnection, which InitilizeAll uses to
    ''' create con.
    ''' </summary>
    Dim m_strConnection As String = String.Empty

    Private m_strCurrentPath_Photos As String = String.Empty
    Private m_strCurrentPath_Templates As String = String.Empty
    Private m_strCurrentPath_Letters As String = String.Empty
    ''' <summary>
    ''' Module fields are initialized in declaration order, so this call runs after the fields above
    ''' it have taken their initial values, and it overwrites several of them: the registry path,
    ''' connection string, production flag and folder paths. A field declared below this line that
    ''' the call writes, and that has its own initializer, would be reset afterwards.
    ''' </summary>
    Private m_strCurrentPath_Database As String = CurrentPath_Database()
    Private ReadOnly m_iCurrentDeclarant As Integer = 0
    ''' <summary>
    ''' These lists start empty rather than Nothing, but their property setters accept any list,
    ''' Nothing included.
    ''' </summary>
    Private _CurrentAnamneseItems As New List(Of Request.AnamneseItem)
    Private _CurrentMedicijnItems As New List(Of Request.Medicijn)
    Private _CurrentAllergieItems As New List(Of Request.Allergie)
    Private _CurrentPatienten As New List(Of Request.Patient)
    Private _CurrentCovidResult As New List(Of Request.CovidResult)

    ''' <summary>
    ''' Both hold an address without its trailing slash. They stay empty until InitilizeAll fills
    ''' them from the registry or the constants.
    ''' </summary>
    Private m_strURL_RalveVio_Api As String = String.Empty
    Private m_strURL_RalveVio_PracticeAdmin As String = String.Empty
    ''' <summary>
    ''' Reads the web settings and help file path, then opens the shared connection. Every failure
    ''' is reported in a message box and none is thrown to the caller.
    ''' </summary>
    Friend Sub InitilizeAll()
        Dim bHelpFileChecked As Boolean = False
        Try
            ' CreateSubKey creates the RalveVio key when it is absent, so the OpenSubKey calls
            ' below find it even on a first run; the settings then fall back to the constants and
            ' defaults.
            If My.Computer.Registry.CurrentUser.CreateSubKey(RegistryPath & "RalveVio") IsNot Nothing Then

                ' The backing fields are cleared directly, because the property setters throw on
                ' an empty value.
                m_strURL_RalveVio_Api = String.Empty
                m_strURL_RalveVio_PracticeAdmin = String.Empty
                ' Production reads the plain value names and test mode reads the same names with a
                ' "_Test" suffix. Each value is used only when it is present and not blank.
                If IsProduction = True Then
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_Api") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_Api").ToString().Trim() <> "" Then
                        URL_RalveVio_Api = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_Api").ToString()
                    End If
                    ' With no registry value the field is still empty here, so the default for
                    ' this mode is used.
                    If URL_RalveVio_Api.Trim() = "" Then
                        URL_RalveVio_Api = URL_RalveVio_Api_Productie
                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_PracticeAdmin") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_PracticeAdmin").ToString().Trim() <> "" Then
                        URL_RalveVio_PracticeAdmin = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_PracticeAdmin").ToString()
                    End If
                    If URL_RalveVio_PracticeAdmin.Trim() = "" Then
                        URL_RalveVio_PracticeAdmin = URL_RalveVio_PracticeAdmin_Productie
                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("IsHTML") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("IsHTML").ToString().Trim() <> "" Then
                        ' CBool accepts "True", "False" or a number. Any other text throws, which
                        ' ends the whole settings block in the Catch below, so the later values
                        ' are not read and the help file is looked up again in the second Try.
                        IsHTML = CBool(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("IsHTML").ToString())
                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("OpenInSeparateWindow2") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("OpenInSeparateWindow2").ToString().Trim() <> "" Then
                        OpenInSeparateWindow = CBool(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("OpenInSeparateWindow2").ToString())
                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths").ToString().Trim() <> "" Then
                        ' CInt throws on text that is not numeric, with the same effect as a bad
                        ' Boolean above.
                        DelayTimeInMonths = CInt(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths").ToString())
                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths_EMail") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths_EMail").ToString().Trim() <> "" Then
                        DelayTimeInMonths_EMail = CInt(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths_EMail").ToString())
                    End If
                Else
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_Api_Test") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_Api_Test").ToString().Trim() <> "" Then
                        URL_RalveVio_Api = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_Api_Test").ToString()
                    End If
                    If URL_RalveVio_Api.Trim() = "" Then
                        URL_RalveVio_Api = URL_RalveVio_Api_Test
                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_PracticeAdmin_Test") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_PracticeAdmin_Test").ToString().Trim() <> "" Then
                        URL_RalveVio_PracticeAdmin = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("RalveVio_PracticeAdmin_Test").ToString()
                    End If
                    If URL_RalveVio_PracticeAdmin.Trim() = "" Then
                        URL_RalveVio_PracticeAdmin = URL_RalveVio_PracticeAdmin_Test
                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("IsHTML_Test") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("IsHTML_Test").ToString().Trim() <> "" Then
                        IsHTML = CBool(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("IsHTML_Test").ToString())
                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("OpenInSeparateWindow_Test2") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("OpenInSeparateWindow_Test2").ToString().Trim() <> "" Then
                        OpenInSeparateWindow = CBool(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("OpenInSeparateWindow_Test2").ToString())
                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths_Test") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths_Test").ToString().Trim() <> "" Then
                        DelayTimeInMonths = CInt(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths_Test").ToString())
                    End If
                    If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths_EMail_Test") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths_EMail_Test").ToString().Trim() <> "" Then
                        DelayTimeInMonths_EMail = CInt(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "RalveVio").GetValue("DelayTimeInMonths_EMail_Test").ToString())
                    End If
                End If

            Else
                ' Reached only when the key could not be created; the URL fields then stay empty.
                MsgBox("Het certificaat voor RalveVio is niet ingesteld.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
            End If
            Dim rkMeldaVik As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath)
            Dim strHelpFile As String = String.Empty
            If rkMeldaVik IsNot Nothing Then
                ' Exe_Directory is joined to the file name with no separator, so it must end in a
                ' backslash: "C:\App\" gives "C:\App\MeldaVikHelpDutch.chm".
                If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup")?.GetValue("Exe_Directory") IsNot Nothing Then strHelpFile = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("Exe_Directory").ToString() & "MeldaVikHelpDutch.chm"
                If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "FormListPatientsLists")?.GetValue("UseSSL") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "FormListPatientsLists").GetValue("UseSSL").ToString().Trim() <> "" Then
                    ' UseSSL comes from a different key; when that value is absent or blank, the
                    ' default of True is kept.
                    m_bUseSSL = CBool(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "FormListPatientsLists").GetValue("UseSSL"))
                End If
            End If
            If Dir(strHelpFile) <> "" Then
                m_strPathHelpFile = strHelpFile
            Else
                MsgBox("Het pad van MeldaVik kan niet worden gevonden.", vbQuestion + vbMsgBoxSetForeground, "MeldaVik")
            End If
            ' Set only when every step above succeeded; it makes the second Try skip its repeated
            ' lookup.
            bHelpFileChecked = True
        Catch ex As Exception
            MsgBox("MainWindow_Loaded fout:" & Environment.NewLine & Environment.NewLine & ex.Message, vbInformation + vbMsgBoxSetForeground, "MeldaVik")
        Finally
            m_bIsLoading = False
        End Try
        ' The help file lookup is repeated outside the first Try, so m_strPathHelpFile is still
        ' set when reading the settings above threw. It is skipped when the first lookup ran. Any
        ' error in this block is ignored.
        Try
            If bHelpFileChecked Then Exit Try
            Dim rkMeldaVik As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(RegistryPath)
            Dim strHelpFile As String = String.Empty
            If rkMeldaVik IsNot Nothing Then
                If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup")?.GetValue("Exe_Directory") IsNot Nothing Then strHelpFile = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("Exe_Directory").ToString() & "MeldaVikHelpDutch.chm"
            End If
            If Dir(strHelpFile) <> "" Then
                m_strPathHelpFile = strHelpFile
            Else
                MsgBox("Het pad van het MeldaVik helpbestand kan niet worden gevonden.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
            End If
        Catch ex As Exception
        End Try
        Try
            ' Each call builds a new connection from CurrentConnection, which CurrentPath_Database
            ' filled at module start. GetCurrentVersionMeldaVik reuses this shared connection.
            con = New OleDbConnection(CurrentConnection)
            ' State is a flag set, so the And tests the Open bit. A freshly created connection is
            ' closed, so Open always runs here.
            If (con.State And ConnectionState.Open) = 0 Then
                con.Open()
            End If
        Catch e As OleDbException
            ' When Open fails, con stays assigned but closed; GetCurrentVersionMeldaVik tries to
            ' open it again later.
            MsgBox("De verbinding met de MeldaVik database is niet gelukt bij het opstarten:" & Environment.NewLine & Environment.NewLine & e.Message, vbCritical + vbQuestion + vbMsgBoxSetForeground, "MeldaVik")
        Catch ex As Exception
            MsgBox("InitilizeAll Fout:" & Environment.NewLine & Environment.NewLine & ex.Message, vbInformation + vbMsgBoxSetForeground, "MeldaVik")
        End Try
    End Sub

    Friend Property IsAdmin As Boolean
        Get
            Return m_bIsAdmin
        End Get
        Set
            m_bIsAdmin = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs first from the field initializer. It decides the registry path, the connection string,
    ''' SQL Server use and production or test mode, and derives the database, letters, photos,
    ''' templates and temp folders, which all share one base folder. It returns that base folder.
    ''' </summary>
    Friend Function CurrentPath_Database() As String
        Dim strPath As String = String.Empty
        Dim strDatabaseNameAndDirectory As String = String.Empty

        ' The default path under the classic VB settings area, built from the fixed title
        ' "MeldaVik".
        m_strRegistryPath = "Software\VB and VBA Program Settings\" & (CurrentSoftwareTitle() & "\")
        If Trim(My.Application.MijnCommand) <> "" Then
            ' The title is the text from index 2 up to "]": for "-[Demo] x" the "]" is at index 6
            ' and Substring(2, 4) gives "Demo". This part runs outside the Try, so a "]" at index
            ' 0 or 1 makes the length negative, and the exception reaches the caller.
            Dim iCurrentPosition As Integer = My.Application.MijnCommand.IndexOf("]")
            If iCurrentPosition > -1 Then
                Dim strCurrentSoftwareTitle As String = Trim(My.Application.MijnCommand.Substring(2, iCurrentPosition - 2))
                If strCurrentSoftwareTitle <> "" Then
                    m_strRegistryPath = "Software\VB and VBA Program Settings\" & strCurrentSoftwareTitle & "\"
                End If
            End If
        End If
        Try
            ' Registry key names are case-insensitive, so "StartUp" and "Startup" open the same
            ' key.
            If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "StartUp")?.GetValue("DatabaseNameAndDirectory") IsNot Nothing Then
                ' The extensions are tested in order ".accdb", ".mdf", then anything else. The
                ' first case uses the ACE provider, the second SQL Server through SQLOLEDB, and
                ' the rest, such as ".mdb", use the Jet provider.
                If InStr(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("DatabaseNameAndDirectory").ToString(), ".accdb") <> 0 Then
                    m_strConnection = ("Provider=Microsoft.ACE.OLEDB.12.0;User Id=admin;Password=;Data Source=" & My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("DatabaseNameAndDirectory").ToString)
                ElseIf InStr(My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("DatabaseNameAndDirectory").ToString(), ".mdf") <> 0 Then
                    ' A missing SQLServer_ value makes ToString throw. The Catch then shows a
                    ' message, and the connection string keeps its previous value.
                    Dim strDatabaseSQLServer_DataSource = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("SQLServer_DataSource").ToString()
                    Dim strDatabaseSQLServer_InitialCatalog = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("SQLServer_InitialCatalog").ToString()
                    Dim strDatabaseSQLServer_UserId = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("SQLServer_UserId").ToString()
                    ' PoolParams is appended with no separator after the catalog or the password,
                    ' so it has to start with its own ";".
                    Dim strDatabaseSQLServer_PoolParams = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("SQLServer_PoolParams").ToString()
                    Dim strDatabaseSQLServer_Password As String = String.Empty
                    ' An empty user id selects Windows authentication (SSPI) with no password.
                    ' Otherwise the stored password is used, and a blank one is replaced by the
                    ' fixed text below.
                    If strDatabaseSQLServer_UserId = "" Then
                        strDatabaseSQLServer_Password = ""
                    Else
                        strDatabaseSQLServer_Password = ""
                        If My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "StartUp").GetValue("SQLServer_Password") IsNot Nothing Then
                            strDatabaseSQLServer_Password = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("SQLServer_Password").ToString()
                        End If
                        If strDatabaseSQLServer_Password = "" Then
                            strDatabaseSQLServer_Password = "YOUR_SQLSERVER_PASSWORD"
                        End If
                    End If
                    If strDatabaseSQLServer_UserId = "" Then
                        m_strConnection = ("Provider=SQLOLEDB;Data Source=" & strDatabaseSQLServer_DataSource & ";Integrated Security=SSPI;Initial Catalog=" & strDatabaseSQLServer_InitialCatalog & strDatabaseSQLServer_PoolParams)
                    Else
                        m_strConnection = ("Provider=SQLOLEDB;Data Source=" & strDatabaseSQLServer_DataSource & ";Initial Catalog=" & strDatabaseSQLServer_InitialCatalog & ";User Id=" & strDatabaseSQLServer_UserId & ";Password=" & strDatabaseSQLServer_Password & strDatabaseSQLServer_PoolParams)
                    End If
                    m_bIsSQLServer = True
                Else
                    m_strConnection = ("Provider=Microsoft.Jet.OLEDB.4.0;User Id=admin;Password=;Data Source=" & My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "Startup").GetValue("DatabaseNameAndDirectory").ToString)
                End If
                ' This is the registered path itself. The folder logic and the test-mode check
                ' below use it.
                strDatabaseNameAndDirectory = My.Computer.Registry.CurrentUser.OpenSubKey(m_strRegistryPath & "StartUp").GetValue("DatabaseNameAndDirectory").ToString
            Else
                ' With no registered database the default is a Jet file under the roaming AppData
                ' folder. Its path contains "Test", so this case always selects test mode.
                strDatabaseNameAndDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MeldaVik\Database Test\MeldaVik.mdb"
                m_strConnection = ("Provider=Microsoft.Jet.OLEDB.4.0;User Id=admin;Password=;Data Source=" & strDatabaseNameAndDirectory)
            End If

            m_strCurrentDatabaseNameAndDirectory = strDatabaseNameAndDirectory
            ' Only this stored name is changed; the folder logic below still works on the original
            ' ".mdf" path.
            If InStr(m_strCurrentDatabaseNameAndDirectory, "MeldaVikSQL.mdf") <> 0 Then
                m_strCurrentDatabaseNameAndDirectory = Replace(m_strCurrentDatabaseNameAndDirectory, "\MeldaVikSQL.mdf", "\MeldaVikSQL.ini")
            End If
            ' Any occurrence of "Test" in the full path selects test mode, including in a folder
            ' name such as "D:\Tests\MeldaVik.mdb".
            If InStr(strDatabaseNameAndDirectory, "Test") <> 0 Then

                IsProduction = False

                If InStr(strDatabaseNameAndDirectory, "MeldaVik.mdb") <> 0 Then
                    ' Replace turns the file path into its folder with a trailing backslash, e.g.
                    ' "D:\Data\MeldaVik.mdb" becomes "D:\Data\". The folders below are appended to
                    ' it directly.
                    strPath = Replace(strDatabaseNameAndDirectory, "\MeldaVik.mdb", "\")
                ElseIf InStr(strDatabaseNameAndDirectory, "MeldaVik.accdb") <> 0 Then
                    strPath = Replace(strDatabaseNameAndDirectory, "\MeldaVik.accdb", "\")
                ElseIf InStr(strDatabaseNameAndDirectory, "MeldaVikSQL.mdf") <> 0 Then
                    strPath = Replace(strDatabaseNameAndDirectory, "\MeldaVikSQL.mdf", "\")
                Else
                    ' An unrecognised file name falls back to a folder under the user's Documents
                    ' folder, not the AppData folder used for the default database.
                    strPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\MeldaVik\Database Test\"
                End If
            Else

                ' The folder logic is the same as in the test branch; only the production flag
                ' differs.
                IsProduction = True

                If InStr(strDatabaseNameAndDirectory, "MeldaVik.mdb") <> 0 Then
                    strPath = Replace(strDatabaseNameAndDirectory, "\MeldaVik.mdb", "\")
                ElseIf InStr(strDatabaseNameAndDirectory, "MeldaVik.accdb") <> 0 Then
                    strPath = Replace(strDatabaseNameAndDirectory, "\MeldaVik.accdb", "\")
                ElseIf InStr(strDatabaseNameAndDirectory, "MeldaVikSQL.mdf") <> 0 Then
                    strPath = Replace(strDatabaseNameAndDirectory, "\MeldaVikSQL.mdf", "\")
                Else
                    strPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\MeldaVik\Database Test\"
                End If
            End If
        Catch ex As Exception
            ' After this message, strPath is still empty and the connection string may not have
            ' been set.
            Windows.MessageBox.Show("drasatra | dental Fout: " & ex.Message, m_strAppTitle, MessageBoxButton.OK, MessageBoxImage.Information)
        End Try

        ' These lines also run after the Catch. When it fired, strPath is empty and the folders
        ' become relative paths, such as "MeldaVikLetters\".
        m_strCurrentPath_Database = strPath
        m_strCurrentPath_Letters = m_strCurrentPath_Database & "MeldaVikLetters\"
        m_strCurrentPath_Photos = m_strCurrentPath_Database & "MeldaVikPhotos\"
        m_strCurrentPath_Templates = m_strCurrentPath_Database & "Templates\"
        m_strUserProfile_AppData_Directory_Temp = m_strCurrentPath_Database & "Temp\"

        ' The field initializer also assigns this value to m_strCurrentPath_Database, so both hold
        ' the same base folder.
        CurrentPath_Database = strPath
        ' Runs on every call, after the Try, with the mode that was just decided; an exception
        ' here reaches the caller.
        WebbrowserCheck.WebbrowserChecker.DoWebbrowserCheck(My.Application.Info.Title, IsProduction)
    End Function

    Friend Property IsHighDPI As Boolean
        Get
            IsHighDPI = m_bIsHighDPI
        End Get
        Set
            m_bIsHighDPI = Value
        End Set
    End Property


    ''' <summary>
    ''' The setter changes only the base folder; the letters, photos, templates and temp folders
    ''' derived from it in CurrentPath_Database keep their old values.
    ''' </summary>
    Friend Property GetCurrentPath_Database As String
        Get
            Return m_strCurrentPath_Database
        End Get
        Set
            m_strCurrentPath_Database = Value
        End Set
    End Property

    Friend Property UserProfile_AppData_Directory_Temp As String
        Get
            Return m_strUserProfile_AppData_Directory_Temp
        End Get
        Set
            m_strUserProfile_AppData_Directory_Temp = Value
        End Set
    End Property

    Friend Property GetCurrentPath_Letters As String
        Get
            Return m_strCurrentPath_Letters
        End Get
        Set
            m_strCurrentPath_Letters = Value
        End Set
    End Property

    Friend Property GetCurrentPath_Templates As String
        Get
            Return m_strCurrentPath_Templates
        End Get
        Set
            m_strCurrentPath_Templates = Value
        End Set
    End Property

    Friend Property GetCurrentPath_Photos As String
        Get
            Return m_strCurrentPath_Photos
        End Get
        Set
            m_strCurrentPath_Photos = Value
        End Set
    End Property


    ''' <summary>
    ''' The login site check in ShowWebsite_RalveVio uses the practice admin address.
    ''' </summary>
    Public ReadOnly Property URL_RalveVio_Login As String
        Get
            Return URL_RalveVio_PracticeAdmin
        End Get
    End Property

    Public Property OpenInSeparateWindow As Boolean
        Get
            Return m_bOpenInSeparateWindow
        End Get
        Set
            m_bOpenInSeparateWindow = Value
        End Set
    End Property

    Public Property IsHTML As Boolean
        Get
            Return m_bIsHTML
        End Get
        Set
            m_bIsHTML = Value
        End Set
    End Property

    Public Property DelayTimeInMonths As Integer
        Get
            Return m_iDelayTimeInMonths
        End Get
        Set
            m_iDelayTimeInMonths = Value
        End Set
    End Property

    Public Property DelayTimeInMonths_EMail As Integer
        Get
            Return m_iDelayTimeInMonths_EMail
        End Get
        Set
            m_iDelayTimeInMonths_EMail = Value
        End Set
    End Property

    Public Property URL_RalveVio_Api As String
        Get
            Return m_strURL_RalveVio_Api
        End Get
        Set(value As String)
            value = value.Trim()
            Dim iLastSlash As Integer = value.LastIndexOf("/")
            If value.Trim().Length = iLastSlash + 1 Then
                value = value.Substring(0, value.LastIndexOf("/")).Trim()
            End If
            m_strURL_RalveVio_Api = value
        End Set
    End Property

    Public Property URL_RalveVio_PracticeAdmin As String
        Get
            Return m_strURL_RalveVio_PracticeAdmin
        End Get
        Set(value As String)
            ' Same trimming rule as URL_RalveVio_Api, including the throw on an empty value.
            value = value.Trim()
            Dim iLastSlash As Integer = value.LastIndexOf("/")
            If value.Trim().Length = iLastSlash + 1 Then
                value = value.Substring(0, value.LastIndexOf("/")).Trim()
            End If
            m_strURL_RalveVio_PracticeAdmin = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the constant for the current mode, minus one trailing slash, without reading the
    ''' registry.
    ''' </summary>
    Public ReadOnly Property URL_RalveVio_Api_Default As String
        Get
            Dim strUrl As String
            If IsProduction Then
                strUrl = URL_RalveVio_Api_Productie
            Else
                strUrl = URL_RalveVio_Api_Test
            End If
            Dim iLastSlash As Integer = strUrl.LastIndexOf("/")
            If strUrl.Trim().Length = iLastSlash + 1 Then
                strUrl = strUrl.Substring(0, strUrl.LastIndexOf("/")).Trim()
            End If
            Return strUrl
        End Get
    End Property

    Public ReadOnly Property URL_RalveVio_PracticeAdmin_Default As String
        Get
            Dim strUrl As String
            If IsProduction Then
                strUrl = URL_RalveVio_PracticeAdmin_Productie
            Else
                strUrl = URL_RalveVio_PracticeAdmin_Test
            End If
            Dim iLastSlash As Integer = strUrl.LastIndexOf("/")
            If strUrl.Trim().Length = iLastSlash + 1 Then
                strUrl = strUrl.Substring(0, strUrl.LastIndexOf("/")).Trim()
            End If
            Return strUrl
        End Get
    End Property

    Friend Property CurrentToken As String
        Get
            Return _CurrentToken
        End Get

        Set
            _CurrentToken = Value
        End Set
    End Property

    Friend Property CurrentPatienten As List(Of Patient)
        Get
            Return _CurrentPatienten
        End Get

        Set
            _CurrentPatienten = Value
        End Set
    End Property

    Friend Property CurrentPatient As Request.Patient
        Get
            Return _CurrentPatient
        End Get

        Set
            _CurrentPatient = Value
        End Set
    End Property

    Friend Property CurrentPractice As Request.Praktijk
        Get
            Return _CurrentPractice
        End Get

        Set
            _CurrentPractice = Value
        End Set
    End Property

    Friend Property CurrentTarieven As Request.Tarieven
        Get
            Return _CurrentTarieven
        End Get

        Set
            _CurrentTarieven = Value
        End Set
    End Property


    Friend Property CurrentHistorie As Request.Historie
        Get
            Return _CurrentHistorie
        End Get

        Set
            _CurrentHistorie = Value
        End Set
    End Property

    Friend Property CurrentBehandelaar As Request.Behandelaar
        Get
            Return _CurrentBehandelaar
        End Get

        Set
            _CurrentBehandelaar = Value
        End Set
    End Property


    Friend Property CurrentAnamneseItems As List(Of Request.AnamneseItem)
        Get
            Return _CurrentAnamneseItems
        End Get

        Set
            _CurrentAnamneseItems = Value
        End Set
    End Property

    Friend Property CurrentMedicijn As List(Of Request.Medicijn)
        Get
            Return _CurrentMedicijnItems
        End Get

        Set
            _CurrentMedicijnItems = Value
        End Set
    End Property

    Friend Property CurrentAllergie As List(Of Request.Allergie)
        Get
            Return _CurrentAllergieItems
        End Get

        Set
            _CurrentAllergieItems = Value
        End Set
    End Property

    Friend Property CurrentCovidResult As List(Of Request.CovidResult)
        Get
            Return _CurrentCovidResult
        End Get

        Set
            _CurrentCovidResult = Value
        End Set
    End Property
    ''' <summary>
    ''' Function to GetParticle from string 'strToDo'
    ''' this Function get te best from string strToDo
    ''' </summary>
    ''' <returns>a string: Last Name</returns>
    Friend Function GetParticle(ByVal strToDo As String) As String
        ' Returns the text after the first comma of the part before the first hyphen. For "Aaa,
        ' van der - Bbb, de" the part before the hyphen is "Aaa, van der", and the result is "van
        ' der". With no comma in that part, or with empty input, it returns "".
        Try
            Dim iLenghtOfParticle As Integer = 0
            Dim strParticle As String = String.Empty
            Dim strLastName As String = String.Empty
            strParticle = Trim(strToDo)
            If strParticle <> "" Then
                ' A hyphen limits the search to the first name part, so a comma in the second part
                ' is ignored.
                If InStr(strParticle, "-") > 0 Then
                    iLenghtOfParticle = CInt(InStr(strParticle, "-"))
                    strParticle = Trim(Strings.Left(Trim(strToDo), iLenghtOfParticle - 1))
                    If InStr(strParticle, ",") > 0 Then
                        iLenghtOfParticle = CInt(InStr(strParticle, ","))
                        strLastName = LTrim(Mid(strParticle, iLenghtOfParticle + 1))
                    End If
                ElseIf InStr(strParticle, ",") > 0 Then
                    iLenghtOfParticle = CInt(InStr(strParticle, ","))
                    strLastName = LTrim(Mid(strParticle, iLenghtOfParticle + 1))
                End If
            End If
            GetParticle = strLastName
        Catch ex As Exception
            GetParticle = ""
        End Try
    End Function

    ''' <summary>
    ''' Function to PlacePreFixInFront from string 'strToDo'
    ''' this Function Place PreFix In Front from string strToDo
    ''' </summary>
    ''' <returns>a string: Last Name</returns>
    Friend Function PlacePreFixInFront(ByVal strToDo As String) As String
        Try
            Dim iLenghtOfParticle As Integer = 0
            Dim strLastName As String = String.Empty
            Dim strParticle As String = String.Empty
            strParticle = Trim(strToDo)
            If strParticle <> "" Then
                ' For "Aaa, van der - Bbb, de", the first part turns into "van der Aaa", then "-"
                ' is appended. The second part, "Bbb, de", turns into "de Bbb", giving "van der
                ' Aaa-de Bbb". The hyphen has no spaces around it.
                If InStr(strParticle, "-") > 0 Then
                    iLenghtOfParticle = CInt(InStr(strParticle, "-"))
                    strParticle = Trim(Strings.Left(Trim(strToDo), iLenghtOfParticle - 1))
                    If InStr(strParticle, ",") > 0 Then
                        iLenghtOfParticle = CInt(InStr(strParticle, ","))
                        strParticle = LTrim(Mid(strParticle, iLenghtOfParticle + 1)) & " " & Left(strParticle, iLenghtOfParticle - 1)
                    End If
                    strParticle = strParticle & "-"
                    iLenghtOfParticle = InStr(Trim(strToDo), "-")
                    strLastName = LTrim(Mid(Trim(strToDo), iLenghtOfParticle + 1))
                    If InStr(strLastName, ",") > 0 Then
                        iLenghtOfParticle = CInt(InStr(strLastName, ","))
                        strLastName = LTrim(Mid(strLastName, iLenghtOfParticle + 1)) & " " & Left(strLastName, iLenghtOfParticle - 1)
                    End If
                    strParticle = strParticle & strLastName
                ElseIf InStr(strParticle, ",") > 0 Then
                    iLenghtOfParticle = CInt(InStr(strParticle, ","))
                    ' With no hyphen, "Aaa, van" becomes "van Aaa". Text with neither a comma nor
                    ' a hyphen comes back trimmed but otherwise unchanged.
                    strParticle = LTrim(Mid(strParticle, iLenghtOfParticle + 1)) & " " & Left(strParticle, iLenghtOfParticle - 1)
                End If
            End If
            PlacePreFixInFront = strParticle
        Catch ex As Exception
            ' On any error the input is returned as it came in, untrimmed.
            PlacePreFixInFront = strToDo
        End Try
    End Function

    ''' <summary>
    ''' Function to Convert the Tariff code
    ''' </summary>
    ''' <returns>a string: Tariff code</returns>
    Friend Function TariffCode2TrimmedExtendedCode(ByVal sCode As String) As String

        ' No Try here, so a Nothing code throws a NullReferenceException to the caller.
        sCode = sCode.ToUpper.Trim
        ' The seven spaces of padding keep every Substring below within range, even for codes
        ' shorter than six characters.
        sCode &= "       "
        ' When characters 3 to 5 are "001" to "004", the code is cut to 3 characters, or to 4 when
        ' its second character is "F": "ABC002" gives "ABC" and "AFC003" gives "AFC0".
        If sCode.Substring(3, 3) = "001" Or sCode.Substring(3, 3) = "002" Or sCode.Substring(3, 3) = "003" Or sCode.Substring(3, 3) = "004" Then
            If sCode.Substring(1, 1) = "F" Then
                TariffCode2TrimmedExtendedCode = sCode.Substring(0, 4)
            Else
                TariffCode2TrimmedExtendedCode = sCode.Substring(0, 3)
            End If
        ElseIf sCode.Substring(4, 2) = "01" Or sCode.Substring(4, 2) = "02" Or sCode.Substring(4, 2) = "03" Or sCode.Substring(4, 2) = "04" Then
            ' When characters 4 and 5 are "01" to "04", the first four characters are kept:
            ' "ABCD01" gives "ABCD".
            TariffCode2TrimmedExtendedCode = sCode.Substring(0, 4)
        ElseIf sCode.Substring(5, 1) = "1" Or sCode.Substring(5, 1) = "2" Or sCode.Substring(5, 1) = "3" Or sCode.Substring(5, 1) = "4" Then
            ' When only character 5 is "1" to "4", five characters are kept: "ABCDE1" gives
            ' "ABCDE".
            TariffCode2TrimmedExtendedCode = sCode.Substring(0, 5)
        Else
            ' Any other code is returned whole; the Trim below then removes the padding.
            TariffCode2TrimmedExtendedCode = sCode
        End If
        TariffCode2TrimmedExtendedCode = TariffCode2TrimmedExtendedCode.Trim()
    End Function

    ''' <summary>
    ''' Function to Convert the lCountSurfaces to a code
    ''' </summary>
    ''' <returns>a string: Surfaces code</returns>
    Friend Function UPT2Code(ByVal lCountSurfaces As Int64) As String
        ' Builds a code from the number's digits. Values under 100 give two digits, and larger
        ' values give their last three digits. A suffix then follows from the ten-thousands and
        ' thousands digits. For example, 23045 gives "045", thousands digit 3 adds "P", and
        ' ten-thousands 2 adds "2", so the result is "045P2".
        Try
            Dim strCodeSurfaces As String = String.Empty
            If lCountSurfaces < 100 Then
                strCodeSurfaces = Format(lCountSurfaces, "00")
            Else
                strCodeSurfaces = Format(lCountSurfaces Mod 1000, "000")
            End If
            ' The CU test compares the whole quotient with 8, so 80012 gives "012CU". The CV test
            ' looks only at the last digit of the quotient, so both 90000 and 190000 take the CV
            ' branch.
            If lCountSurfaces \ 10000 = 8 Then 'Full Denture CU
                strCodeSurfaces = strCodeSurfaces & "CU"
            ElseIf lCountSurfaces \ 10000 Mod 10 = 9 Then 'Root Canal Treatment CV
                strCodeSurfaces = strCodeSurfaces & "CV"
            Else
                ' The thousands digit picks one letter: 1 to 9 map to V, I, P, R, O, S, B, C and
                ' A.
                If lCountSurfaces \ 1000 Mod 10 = 1 Then
                    strCodeSurfaces = strCodeSurfaces & "V"
                ElseIf lCountSurfaces \ 1000 Mod 10 = 2 Then
                    strCodeSurfaces = strCodeSurfaces & "I"
                ElseIf lCountSurfaces \ 1000 Mod 10 = 3 Then
                    strCodeSurfaces = strCodeSurfaces & "P"
                ElseIf lCountSurfaces \ 1000 Mod 10 = 4 Then
                    strCodeSurfaces = strCodeSurfaces & "R"
                ElseIf lCountSurfaces \ 1000 Mod 10 = 5 Then
                    strCodeSurfaces = strCodeSurfaces & "O"
                ElseIf lCountSurfaces \ 1000 Mod 10 = 6 Then
                    strCodeSurfaces = strCodeSurfaces & "S"
                ElseIf lCountSurfaces \ 1000 Mod 10 = 7 Then
                    strCodeSurfaces = strCodeSurfaces & "B"
                ElseIf lCountSurfaces \ 1000 Mod 10 = 8 Then
                    strCodeSurfaces = strCodeSurfaces & "C"
                ElseIf lCountSurfaces \ 1000 Mod 10 = 9 Then
                    strCodeSurfaces = strCodeSurfaces & "A"
                ElseIf lCountSurfaces \ 10000 > 0 And lCountSurfaces \ 10000 < 5 Then
                    strCodeSurfaces = strCodeSurfaces & "0"
                End If
                If lCountSurfaces \ 10000 > 0 And lCountSurfaces \ 10000 < 5 Then
                    strCodeSurfaces = strCodeSurfaces & (lCountSurfaces \ 10000).ToString
                End If
            End If
            UPT2Code = strCodeSurfaces
        Catch ex As Exception
            ' On any error the function returns "00".
            UPT2Code = "00"
        End Try
    End Function


    Friend Property UseSSL As Boolean
        Get
            Return m_bUseSSL
        End Get
        Set
            m_bUseSSL = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by InitilizeAll only when the file exists; otherwise it stays empty.
    ''' </summary>
    Friend Property PathHelpFile As String
        Get
            Return m_strPathHelpFile
        End Get
        Set
            m_strPathHelpFile = Value
        End Set
    End Property

    Friend Property IsSQLServer As Boolean
        Get
            IsSQLServer = m_bIsSQLServer
        End Get
        Set
            m_bIsSQLServer = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter does not affect con, which was already created from the old value.
    ''' </summary>
    Friend Property CurrentConnection As String
        Get
            CurrentConnection = m_strConnection
        End Get
        Set
            m_strConnection = Value
        End Set
    End Property

    Friend Property ApplicationTitle As String
        Get
            ApplicationTitle = m_strAppTitle
        End Get
        Set
            m_strAppTitle = Value
        End Set
    End Property

    Friend Function CurrentSoftwareTitle() As String
        CurrentSoftwareTitle = "MeldaVik"
    End Function

    ''' <summary>
    ''' Returns the cached value without querying the database; call GetCurrentVersionMeldaVik to
    ''' refresh it.
    ''' </summary>
    Friend Function CurrentVersionMeldaVik() As Long
        CurrentVersionMeldaVik = m_lCurrentVersionMeldaVik
    End Function

    ''' <summary>
    ''' CurrentPath_Database sets this from "Test" in the database path. It chooses the registry
    ''' value names in InitilizeAll and the default addresses.
    ''' </summary>
    Friend Property IsProduction As Boolean
        Get
            IsProduction = m_bIsProduction
        End Get
        Set
            m_bIsProduction = Value
        End Set
    End Property

    ''' <summary>
    ''' CurrentPath_Database sets this; InitilizeAll builds all of its key paths from it.
    ''' </summary>
    Friend Property RegistryPath As String
        Get
            RegistryPath = m_strRegistryPath
        End Get
        Set
            m_strRegistryPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Makes text usable as a file name. Each listed character becomes a space, runs of spaces are
    ''' shortened, and the result is cut to 245 characters, then trimmed.
    ''' </summary>
    Friend Function FilteredFileName(ByVal strFileName As String) As String
        Dim iPosition As Integer
        Dim strFiltered As String = strFileName
        For iPosition = 1 To Len(strFiltered)
            Select Case Mid(strFiltered, iPosition, 1)
                ' The dot is replaced too, so pass the name without its extension and add the
                ' extension afterwards.
                Case "\", "/", ":", "*", "?", "<", ">", "|", "'", ".", """", "(", ")", "&"
                    Mid(strFiltered, iPosition, 1) = " "
            End Select
        Next
        ' The passes run from long runs to short ones: a run of 10 spaces becomes 4 after the
        ' first pass and 1 after the second.
        strFiltered = Replace(strFiltered, "    ", " ")
        strFiltered = Replace(strFiltered, "    ", " ")
        strFiltered = Replace(strFiltered, "   ", " ")
        strFiltered = Replace(strFiltered, "  ", " ")
        ' The cut comes before the final Trim, so a trailing space at the cut is removed and the
        ' result can be shorter than 245 characters.
        If strFiltered.Length > 245 Then
            strFiltered = strFiltered.Substring(0, 245)
        End If
        FilteredFileName = strFiltered.Trim()
    End Function

    Friend Function GetCurrentVersionMeldaVik() As Long
        ' Reset first, so when con is Nothing, the Exe_Directory value is missing or no row is
        ' found, the result is 0.
        m_lCurrentVersionMeldaVik = 0
        Try
            If con IsNot Nothing Then
                ' Reopens the shared connection from InitilizeAll if it is closed.
                If (con.State And ConnectionState.Open) = 0 Then
                    con.Open()
                End If
                ' This checks the fixed "MeldaVik" key, not RegistryPath, so a software title
                ' taken from the command text does not change it. Without Exe_Directory there, the
                ' query is skipped and 0 is returned.
                If My.Computer.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\MeldaVik\Startup") IsNot Nothing AndAlso My.Computer.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\MeldaVik\Startup").GetValue("Exe_Directory") IsNot Nothing Then
                    Dim strSQL As String = String.Empty
                    ' Reads the text column of the TariffPrivate row with ID 0. Only its leading
                    ' number is used.
                    strSQL = "SELECT "
                    strSQL &= "Description_Dutch "
                    strSQL &= "FROM TariffPrivate "
                    strSQL &= "WHERE TariffPrivate_ID = 0"
                    Dim dbcmd As New OleDbCommand(strSQL, con)
                    Dim rsGetCurrentVersionMeldaVik As OleDbDataReader = dbcmd.ExecuteReader(CommandBehavior.Default)
                    Do While rsGetCurrentVersionMeldaVik.Read
                        ' Val reads the leading numeric part, so "123 abc" gives 123. If several
                        ' rows match, the last one read wins.
                        m_lCurrentVersionMeldaVik = CLng(Val(rsGetCurrentVersionMeldaVik(0).ToString))
                    Loop
                    rsGetCurrentVersionMeldaVik.Close()
                End If
            End If
            ' Leaving through Exit Function still runs the Finally block, which sets the return
            ' value on every path, errors included.
            Exit Function

        Catch ex As System.Data.OleDb.OleDbException
            Windows.MessageBox.Show("OleDbException: " & ex.Message, m_strAppTitle, MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.Cancel)
        Catch ex As Exception
            MsgBox("GetCurrentVersionMeldaVik fout:" & Environment.NewLine & Environment.NewLine & ex.Message, vbInformation + vbMsgBoxSetForeground, "MeldaVik")
        Finally
            GetCurrentVersionMeldaVik = m_lCurrentVersionMeldaVik
        End Try
    End Function

    ''' <summary>
    ''' Gets a token from the API with the client key, checks CurrentPatient's practice with that
    ''' token, then probes the login site. It returns "" on success, or message text describing the
    ''' first failure; exceptions become text too and are not thrown.
    ''' </summary>
    Friend Function ShowWebsite_RalveVio() As String

        ShowWebsite_RalveVio = String.Empty
        Dim strResponseError As String = String.Empty
        Try

            Dim clientKey As String = "YOUR_CLIENT_KEY"

            Dim strToken As String = String.Empty
            ' The address is built from URL_RalveVio_Api, which holds no trailing slash, so it is
            ' empty until InitilizeAll has set it.
            Dim requestToken = TryCast(WebRequest.Create($"{URL_RalveVio_Api}/access/Get?clientKey={clientKey}"), HttpWebRequest)
            requestToken.Method = "Get"
            requestToken.ContentLength = 0

            Dim strResponseRalveVio As String = String.Empty
            Dim strResultRalveVio As String = String.Empty

            ' For an HTTP error status, GetResponse throws a WebException, which the outer Catch
            ' turns into the unavailable-site text.
            Using response As HttpWebResponse = TryCast(requestToken.GetResponse(), HttpWebResponse)
                If response.StatusCode = HttpStatusCode.OK Then
                    Using reader = New StreamReader(response.GetResponseStream())
                        strResponseRalveVio = reader.ReadToEnd()
                    End Using

                    Dim oJsonObject As JObject = JObject.Parse(strResponseRalveVio)
                    ' The token is read from the "Token" field of the JSON reply and passed in the
                    ' query string of the next request.
                    strResultRalveVio = oJsonObject.SelectToken("Token")
                    strToken = strResultRalveVio
                    ' CurrentPatient must already be set; if it is Nothing, the resulting
                    ' NullReferenceException is reported through the Catch.
                    Dim requestPractice = TryCast(WebRequest.Create($"{URL_RalveVio_Api}/practice/get?practiceAgb={CurrentPatient.PracticeAgb}&token={strToken}"), HttpWebRequest)
                    requestPractice.Method = "GET"
                    requestPractice.ContentLength = 0

                    Using responsePractice As HttpWebResponse = TryCast(requestPractice.GetResponse(), HttpWebResponse)
                        If responsePractice.StatusCode = HttpStatusCode.OK Then
                            Using reader As StreamReader = New StreamReader(responsePractice.GetResponseStream())
                                strResponseRalveVio = reader.ReadToEnd()
                            End Using

                        Else
                            strResponseError = responsePractice.StatusDescription
                        End If

                        If strResponseError = "" Then
                            strResultRalveVio = JObject.Parse(strResponseRalveVio).SelectToken("Result")
                            ' Any value of "Result" other than "OK" shows a message and adds the
                            ' error description to the returned text.
                            If strResultRalveVio <> "OK" Then
                                MsgBox($"De praktijk '{CurrentPatient.CurrentPractice_Name}' met AGB {CurrentPatient.PracticeAgb} is nog niet geregistreerd.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
                                strResponseError = "AGB " & CurrentPatient.PracticeAgb & Environment.NewLine & Environment.NewLine & MainWindow.GetErrorDescription(strResultRalveVio)
                            End If
                        End If

                    End Using
                Else
                    strResponseError = response.StatusDescription
                End If
            End Using

            ' The login site is probed only when both API calls succeeded.
            If strResponseError = "" Then
                If IsProduction Then
                    strResponseError = IsValidUrl(URL_RalveVio_Login)
                Else
                    ' Both modes run the same probe; in test mode a failure also shows an extra
                    ' message box.
                    strResponseError = IsValidUrl(URL_RalveVio_Login)
                    If strResponseError <> "" Then
                        MsgBox("De test website van drasatra | dental is NIET beveiligd." & Environment.NewLine & "Dit leidt tot lange wachttijden op een antwoord, maar kan geen schade opleveren.", vbInformation + vbMsgBoxSetForeground, "MeldaVik")
                    End If
                End If
            End If
            If strResponseError.Trim() <> "" Then
                ShowWebsite_RalveVio = "Antwoord van de drasatra | dental website Is ongeldig." & Environment.NewLine & Environment.NewLine & strResponseError
            Else
                ShowWebsite_RalveVio = ""
            End If
        Catch ex As Exception
            ShowWebsite_RalveVio = "De website van de drasatra | dental is niet beschikbaar:" & Environment.NewLine & Environment.NewLine & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Function to test for valid Url
    ''' </summary>
    Private Function IsValidUrl(url As String) As String
        Dim strResponseError As String = String.Empty
        Try
            ' Returns "" when the URL answers with status 200 (OK), the status description for
            ' another success status, or message text when the request fails or times out.
            Dim request = TryCast(WebRequest.Create(url), HttpWebRequest)
            request.Method = "GET"
            request.ContentLength = 0
            ' Waits at most 5 seconds for the response, unlike the 100-second default of the
            ' requests in ShowWebsite_RalveVio.
            request.Timeout = 5000
            Using response As HttpWebResponse = TryCast(request.GetResponse(), HttpWebResponse)
                If response.StatusCode = HttpStatusCode.OK Then
                    strResponseError = ""
                Else
                    strResponseError = response.StatusDescription
                End If
                response.Close()
            End Using
        Catch ex As Exception
            ' The text always names URL_RalveVio_Login, whatever URL was passed in; the only
            ' caller passes that address.
            strResponseError = "De geteste website voor inloggen '" & URL_RalveVio_Login & "' reageert niet." & Environment.NewLine & Environment.NewLine & ex.Message
        End Try
        IsValidUrl = strResponseError
    End Function
End Module
