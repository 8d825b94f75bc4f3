Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.IO
''' <summary>
''' Holds the client's connection, identity and logging settings. Five of them are kept as
''' "key,value" lines in Settings.txt under the common application data folder. The constructor
''' creates the folders, writes defaults when needed and then loads the file.
''' </summary>
Public Class mSettings
    Inherits mBase
    ''' <summary>
    ''' Set first in the constructor because SaveSettings calls GrantAccess, and GrantAccess logs
    ''' its failures through this parent.
    ''' </summary>
    Private Property MyParent As vmMainWindow
    ''' <summary>
    ''' Used as the folder name under common application data for both Settings.txt and Temp, so
    ''' changing it after construction moves where later loads and saves go.
    ''' </summary>
    Public Property ApplicationName As String = "iPicoWizRemoteClientV2"
    ''' <summary>
    ''' This property and the next two raise no change notification, and SaveSettings and
    ''' LoadSettings neither write nor read them. TempFolder is assigned by the constructor.
    ''' </summary>
    Public Property TempFolder As String = ""
    Public Property WebToken() As String = ""
    Public Property GetConfigTime() As Integer = 60
    ''' <summary>
    ''' LoadSettings and GrabSettingsFromPreviousVersion assign these backing fields directly, so
    ''' reading the file line by line does not fire a save for each line.
    ''' </summary>
    Private _WebServiceIp As String = "service.example"
    Private _WebServicePort As String = "80"
    Private _StationGUID As String = ""
    Private _Licence As String = ""
    ''' <summary>
    ''' Defaults to the current user's desktop until a LogPath line is loaded.
    ''' </summary>
    Private _LogPath As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
    ''' <summary>
    ''' Each persisted property's setter notifies and then rewrites the whole settings file, so
    ''' setting several of them in a row performs several full saves.
    ''' </summary>
    Public Property WebServiceIp() As String
        Get
            Return _WebServiceIp
        End Get
        Set(value As String)
            _WebServiceIp = value
            OnPropertyChanged("WebServiceIp")
            SaveSettings()
        End Set
    End Property
    Public Property WebServicePort() As String
        Get
            Return _WebServicePort
        End Get
        Set(value As String)
            _WebServicePort = value
            OnPropertyChanged("WebServicePort")
            SaveSettings()
        End Set
    End Property
    Public Property StationGUID() As String
        Get
            Return _StationGUID
        End Get
        Set(value As String)
            _StationGUID = value
            OnPropertyChanged("StationGUID")
            SaveSettings()
        End Set
    End Property
    Public Property LogPath() As String
        Get
            Return _LogPath
        End Get
        Set(value As String)
            _LogPath = value
            OnPropertyChanged("LogPath")
            SaveSettings()
        End Set
    End Property
    Public Property Licence() As String
        Get
            Return _Licence
        End Get
        Set(value As String)
            _Licence = value
            OnPropertyChanged("Licence")
            SaveSettings()
        End Set
    End Property
    ' Points a service client, made from App.config, at the host and port of these settings
    Public Sub SetServiceAddress(ByVal E As ServiceModel.Description.ServiceEndpoint)
        ' Only the host and port are replaced; the scheme and path of the configured address are
        ' kept. The string port is converted to the integer Port here, so a non-numeric value set
        ' through WebServicePort throws at this point.
        E.Address = New ServiceModel.EndpointAddress(New UriBuilder(E.Address.Uri) With {.Host = WebServiceIp, .Port = WebServicePort}.Uri)
    End Sub
    ''' <summary>
    ''' Reads Settings.txt into the backing fields and then fills gaps. An empty licence pulls
    ''' values from the older settings folder, and an empty station GUID gets a new one that is
    ''' saved immediately.
    ''' </summary>
    Public Sub LoadSettings()
        Dim sSettingsFileLoc As String = "", bDataLine() As String = {}
        ' The filter below swallows the error only when Settings.txt is missing. Any other failure
        ' while the file exists propagates to the caller.
        Try
            sSettingsFileLoc = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & ApplicationName & "\Settings.txt"
            Dim sr As New StreamReader(sSettingsFileLoc, System.Text.Encoding.UTF8)
            Dim inputline As String
            Do
                'Comma,value
                inputline = sr.ReadLine()
                ' Skips lines starting with an apostrophe or slash, including the header that
                ' SaveSettings writes, and lines whose first character is blank. The final Nothing
                ' from ReadLine also fails the blank test, so it is never parsed.
                If Mid(inputline, 1, 1) <> "'" And Mid(inputline, 1, 1) <> "/" And Trim(Mid(inputline, 1, 1)) <> "" Then
                    Try
                        ' Splits at the first comma only, so a value may contain commas:
                        ' "LogPath,D:\Logs,old" gives the key LogPath and the value "D:\Logs,old".
                        ' A line with no comma has no second element, and the inner Catch drops
                        ' it.
                        bDataLine = inputline.Split({","c}, 2)
                        ' Keys must match the text SaveSettings writes, and unknown keys are
                        ' ignored. LogPath and WebServiceIp keep surrounding spaces; the other
                        ' values are trimmed.
                        Select Case bDataLine(0)
                            Case "LogPath"
                                _LogPath = bDataLine(1)
                                OnPropertyChanged("LogPath")
                            Case "StationGUID"
                                _StationGUID = Trim(bDataLine(1))
                                OnPropertyChanged("StationGUID")
                            Case "Licence"
                                _Licence = Trim(bDataLine(1))
                                OnPropertyChanged("Licence")
                            Case "WebServicePort"
                                ' " 8081 " becomes "8081", while a non-numeric value such as "abc"
                                ' resets the port to "80".
                                If IsNumeric(Trim(bDataLine(1))) Then _WebServicePort = Trim(bDataLine(1)) Else _WebServicePort = "80"
                                OnPropertyChanged("WebServicePort")
                            Case "WebServiceIp"
                                _WebServiceIp = bDataLine(1)
                                OnPropertyChanged("WebServiceIp")
                        End Select
                    Catch ex As Exception

                    End Try
                End If
            Loop Until inputline Is Nothing
            sr.Close()
        Catch ex As Exception When Not File.Exists(sSettingsFileLoc)
        End Try
        'Try to get settings from ProggieData\iPicoWizRemoteClient
        If Licence = "" Then
            ' Runs before the GUID check, so a station GUID recovered from the older folder is
            ' kept instead of a new one being generated.
            GrabSettingsFromPreviousVersion()
        End If
        If StationGUID = "" Then
            ' Generated once and persisted, so later loads reuse the same identifier.
            _StationGUID = Guid.NewGuid.ToString
            OnPropertyChanged("StationGUID")
            SaveSettings()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the file from the five backing fields: it deletes the file, writes it again, and
    ''' then grants the World group full control.
    ''' </summary>
    Public Sub SaveSettings()
        ' The leading apostrophe makes LoadSettings skip this header. Lines end in CR LF, with
        ' none after the last line.
        Dim sSettings As String = "'Settings files, make sure you know what you are doing!" & vbCr & vbLf
        sSettings = sSettings & "LogPath," & _LogPath & vbCr & vbLf
        sSettings = sSettings & "StationGUID," & _StationGUID & vbCr & vbLf
        sSettings = sSettings & "Licence," & _Licence & vbCr & vbLf
        sSettings = sSettings & "WebServicePort," & _WebServicePort & vbCr & vbLf
        sSettings = sSettings & "WebServiceIp," & _WebServiceIp
        Dim filename As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & ApplicationName & "\Settings.txt"
        Try
            If File.Exists(filename) = True Then
                ' A failed delete is ignored because the StreamWriter below overwrites the file
                ' anyway. Errors from the writer itself, such as a missing folder, are not caught
                ' here.
                Kill(filename)
            End If
        Catch ex As Exception
        End Try
        Using sw As StreamWriter = New StreamWriter(filename)
            sw.Write(sSettings)
            sw.Flush()
            sw.Close()
        End Using
        ' Applied only after the Using block has closed the file.
        GrantAccess(filename)
    End Sub
    ''' <summary>
    ''' Does nothing when the older file is absent. Otherwise it copies only LogPath, StationGUID
    ''' and Licence, leaves the port and address as already loaded, and saves the merged result.
    ''' </summary>
    Private Sub GrabSettingsFromPreviousVersion()
        Dim sSettingsFileLoc As String = "", bDataLine() As String = {}
        sSettingsFileLoc = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\iPicoWizRemoteClient\Settings.txt"

        If File.Exists(sSettingsFileLoc) = True Then
            Try
                Dim sr As New StreamReader(sSettingsFileLoc, System.Text.Encoding.UTF8)
                Dim inputline As String
                Do
                    'Comma,value
                    inputline = sr.ReadLine()
                    If Mid(inputline, 1, 1) <> "'" And Mid(inputline, 1, 1) <> "/" And Trim(Mid(inputline, 1, 1)) <> "" Then
                        Try
                            bDataLine = inputline.Split({","c}, 2)
                            Select Case bDataLine(0)
                                Case "LogPath"
                                    _LogPath = bDataLine(1)
                                    OnPropertyChanged("LogPath")
                                Case "StationGUID"
                                    _StationGUID = Trim(bDataLine(1))
                                    OnPropertyChanged("StationGUID")
                                Case "Licence"
                                    _Licence = Trim(bDataLine(1))
                                    OnPropertyChanged("Licence")
                            End Select
                        Catch ex As Exception

                        End Try
                    End If
                Loop Until inputline Is Nothing
                sr.Close()
            Catch ex As Exception
            Finally
                ' Runs in Finally, so whatever was merged is saved even if reading fails partway.
                SaveSettings()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Adds an allow rule that gives the well-known World SID full control of the given path. Any
    ''' failure is logged and swallowed, and True is returned in every case.
    ''' </summary>
    Public Function GrantAccess(sFile As String) As Boolean
        Try
            'check if the file exists
            If File.Exists(sFile) Then

                'get an instance of the file/directory
                Dim myDirectory As New IO.DirectoryInfo(sFile)

                'get it's ACL
                Dim myDirectorySecurity As DirectorySecurity = myDirectory.GetAccessControl()

                'add the FileSystemAccessRule to the security settings 
                myDirectorySecurity.AddAccessRule(New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing), FileSystemRights.FullControl, InheritanceFlags.None, PropagationFlags.NoPropagateInherit, AccessControlType.Allow))

                'set the new ACL on the file/directory
                myDirectory.SetAccessControl(myDirectorySecurity)
            End If
        Catch ex As Exception
            MyParent.LogIt("Unable to set rights on settings file:", sFile & vbCrLf & ex.Message)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Order matters here. The parent is stored before any save, the folders exist before
    ''' SaveSettings writes into them, and LoadSettings runs last against a file that has just been
    ''' ensured.
    ''' </summary>
    Sub New(DF As vmMainWindow)
        MyParent = DF
        Try
            If System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & ApplicationName) = False Then
                System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & ApplicationName)
                ' Writes the default values into the new folder so that LoadSettings has a file to
                ' read.
                SaveSettings()
            End If
        Catch ex As Exception

        End Try
        Try
            If System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & ApplicationName & "\Temp") = False Then
                System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & ApplicationName & "\Temp")
            End If
        Catch ex As Exception

        End Try
        ' Assigned even if creating the Temp folder failed.
        TempFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & ApplicationName & "\Temp"

        Try
            ' Covers a folder that exists without a settings file.
            If System.IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & ApplicationName & "\Settings.txt") = False Then
                SaveSettings()
            End If
        Catch ex As Exception

        End Try
        LoadSettings()
    End Sub
End Class
