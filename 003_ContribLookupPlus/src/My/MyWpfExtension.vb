#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF
    ''' projects.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider creates its instance on first use and keeps one per thread.
        ''' </summary>
        Private ReadOnly s_application As New ThreadSafeObjectProvider(Of MyWpfApplication)
        Private ReadOnly s_computer As New ThreadSafeObjectProvider(Of MyWpfComputer)

        ''' <summary>
        ''' Returns information about the current application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As MyWpfApplication
            Get
                ' Gives My.Application as the WPF application wrapper.
                Return s_application.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As MyWpfComputer
            Get
                ' My.Computer serves the Ctrl check in the key handler.
                Return s_computer.GetInstance()
            End Get
        End Property
    End Module

    ''' <summary>
    ''' My.Application of a WPF program: the assembly information and the running main window.
    ''' </summary>
    Class MyWpfApplication
        Inherits Global.Microsoft.VisualBasic.ApplicationServices.ApplicationBase

        Public ReadOnly Property MainWindow() As Global.System.Windows.Window
            Get
                Return Global.System.Windows.Application.Current.MainWindow
            End Get
        End Property
    End Class

    ''' <summary>
    ''' My.Computer of a WPF program.
    ''' </summary>
    Class MyWpfComputer
        Inherits Global.Microsoft.VisualBasic.Devices.Computer
    End Class
End Namespace

#End If
