Class Application
    ' Startup opens MainWindow (StartupUri in Application.xaml).
End Class
