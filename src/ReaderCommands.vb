''' <summary>
''' Command bound to a reader's button; it runs the reader method it was made with.
''' </summary>
Public Class mReaderCommand
    Implements System.Windows.Input.ICommand
    ''' <summary>
    ''' The reader method this command runs. The constructor sets it once and nothing replaces it
    ''' afterwards.
    ''' </summary>
    Private ReadOnly MyAction As Action

    ''' <summary>
    ''' Nothing here raises this event, so bound controls never re-query CanExecute.
    ''' </summary>
    Public Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged

    Public Sub New(ByVal A As Action)
        MyAction = A
    End Sub
    ''' <summary>
    ''' Returns True for any parameter, so the button stays enabled and the reader method must cope
    ''' with being called in any state.
    ''' </summary>
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return True
    End Function
    Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
        ' The command parameter is ignored. The action already knows its reader.
        MyAction()
    End Sub
End Class

''' <summary>
''' Each subclass binds one method of the reader R, so one command instance serves one reader.
''' </summary>
Public Class DoConnectCommand : Inherits mReaderCommand
    Public Sub New(ByVal R As mReaderObject)
        MyBase.New(AddressOf R.Connect)
    End Sub
End Class

Public Class DoDisconnectCommand : Inherits mReaderCommand
    Public Sub New(ByVal R As mReaderObject)
        MyBase.New(AddressOf R.Disconnect)
    End Sub
End Class

Public Class DoSyncTimeCommand : Inherits mReaderCommand
    Public Sub New(ByVal R As mReaderObject)
        MyBase.New(AddressOf R.SyncReaderTime)
    End Sub
End Class

Public Class DoDownloadFSLSCommand : Inherits mReaderCommand
    Public Sub New(ByVal R As mReaderObject)
        MyBase.New(AddressOf R.DownloadFSLS)
    End Sub
End Class
