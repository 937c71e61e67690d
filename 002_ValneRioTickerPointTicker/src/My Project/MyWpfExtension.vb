' My for a WPF program: My.Application is this program's Application (with Info and Shutdown),
' My.Computer the machine.
Partial Class Application
    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            ' A new AssemblyInfo on each read, for the assembly that holds this Application class.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(Application).Assembly)
        End Get
    End Property
End Class

Namespace My
    <HideModuleName()>
    Friend Module MyWpfExtension
        Private ReadOnly _computer As New Microsoft.VisualBasic.Devices.Computer

        Friend ReadOnly Property Application As Application
            Get
                ' Nothing before the WPF application object exists; the cast fails if Current is
                ' of another Application type.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

        Friend ReadOnly Property Computer As Microsoft.VisualBasic.Devices.Computer
            Get
                Return _computer
            End Get
        End Property
    End Module
End Namespace
