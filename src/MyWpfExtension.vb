''' <summary>
''' The My namespace of this WPF program: My.Application, My.Computer and My.Windows.
''' </summary>
Namespace My
    Module MyWpfExtension
        Private ReadOnly m_Computer As New Devices.Computer
        Private ReadOnly m_Windows As New MyWindows

        ''' <summary>
        ''' The running application, with MijnCommand and Info.
        ''' </summary>
        Friend ReadOnly Property Application() As Global.QuareTix.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.QuareTix.Application)
            End Get
        End Property

        Friend ReadOnly Property Computer() As Devices.Computer
            Get
                Return m_Computer
            End Get
        End Property

        Friend ReadOnly Property Windows() As MyWindows
            Get
                Return m_Windows
            End Get
        End Property

        ''' <summary>
        ''' The compiler adds one property and one m_ field for each window of this project.
        ''' </summary>
        <MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "")>
        Friend NotInheritable Class MyWindows
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
                If Instance Is Nothing Then Return New T
                Return Instance
            End Function

            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub
        End Class
    End Module
End Namespace

Partial Class Application
    Private ReadOnly m_Info As New ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())

    ''' <summary>
    ''' Title, version and the other assembly attributes of this program.
    ''' </summary>
    Friend ReadOnly Property Info() As ApplicationServices.AssemblyInfo
        Get
            Return m_Info
        End Get
    End Property
End Class
