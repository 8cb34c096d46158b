Namespace My

    ''' <summary>
    ''' The My members that a WPF program fills itself, because MyType is Custom.
    ''' </summary>
    <HideModuleName()>
    Module MyWpfExtension

        ''' <summary>
        ''' The running application, which carries Info and the main window.
        ''' </summary>
        Friend ReadOnly Property Application() As Global.JaldeTro.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.JaldeTro.Application)
            End Get
        End Property

        ''' <summary>
        ''' The computer the program runs on, for its operating system name.
        ''' </summary>
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return New Global.Microsoft.VisualBasic.Devices.Computer()
            End Get
        End Property

    End Module

End Namespace
