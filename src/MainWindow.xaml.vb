Class MainWindow
    Private MyVM As vmMainWindow

    Public Sub New()
        InitializeComponent()
        MyVM = New vmMainWindow(Me)
        DataContext = MyVM
    End Sub

    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        MyVM.AppClosing()
    End Sub

    ' Hands the typed line ("tag" or "tag;checkpoint") to the view model
    Private Sub SendTag_Click(sender As Object, e As RoutedEventArgs)
        MyVM.ReceiveTag(txtTag.Text)
        txtTag.Clear()
    End Sub

    Private Sub DownloadAllFSLS_Click(sender As Object, e As RoutedEventArgs)
        MyVM.DownloadAllFSLS()
    End Sub

    ' ClearReader has no command, so the button's reader is taken from its DataContext
    Private Sub ClearReader_Click(sender As Object, e As RoutedEventArgs)
        CType(CType(sender, FrameworkElement).DataContext, mReaderObject).ClearReader()
    End Sub
End Class
