' Gathers the process's command-line arguments into one space-joined string at startup. On a later
' launch it rebuilds that string from the new arguments and passes it to the main window's
' ParseMijnCommand.
Imports System.Windows.Threading
Imports System.Windows

Class Application

    Private m_strCommand As String


    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        m_strCommand = ""
        ' Index 0 of GetCommandLineArgs is the executable path, so the loop starts at 1. With no
        ' arguments the string stays empty.
        For intCommand As Integer = 1 To Environment.GetCommandLineArgs.Length - 1
            MijnCommand = Trim(Environment.GetCommandLineArgs(intCommand))
        Next
    End Sub
    ''' <summary>
    ''' The setter appends a space and the value rather than replacing, so arguments "a" and "b"
    ''' yield " a b", with a leading space.
    ''' </summary>
    Friend Property MijnCommand() As String
        Get
            Return m_strCommand
        End Get
        Set(value As String)
            m_strCommand &= " " & value
        End Set
    End Property

    Private Sub MyApplication_StartupNextInstance(sender As Object, e As ApplicationServices.StartupNextInstanceEventArgs)
        e.BringToForeground = True
        ' Cleared first because the setter only appends, so the previous arguments would otherwise
        ' remain.
        m_strCommand = ""
        For Each arg As String In e.CommandLine
            MijnCommand = Trim(arg)
        Next

        My.Windows.MainWindow.ParseMijnCommand(True)
        My.Windows.MainWindow.BringIntoView()
    End Sub

End Class
