Namespace My
    ''' <summary>
    ''' With MyType Custom the compiler makes no My.Application; this one is the running WPF
    ''' application.
    ''' </summary>
    <HideModuleName()>
    Module MyWpfExtension
        Friend ReadOnly Property Application As Global.Remote_Client_V2.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.Remote_Client_V2.Application)
            End Get
        End Property
    End Module
End Namespace
