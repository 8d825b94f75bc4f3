Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.Threading
Imports OxyPlot
Imports Remote_Client_V2.wsMain

Public Class vmMainWindow : Inherits mBase
    Private _MyForm As MainWindow

    ' This is the main version number of the client
    Const iBuildNo As Integer = 8

    'This is our main loop timer
    Private MyTimer As Windows.Threading.DispatcherTimer

    ' The data is added to a Out Buffer by other threads, and picked up by the 
    ' "Send" thread, which runs in its own thread, not GUI thread
    Public OutBuffer As New BlockingCollection(Of String)
    Private threadOut As Thread
    Private bufferTimeout As New TimeSpan(0, 0, 0, 0, 10)

    ' This counts down until we redownload the config from the webserver
    Private GetConfigCounter As Integer

    ' Counter which determines when to do our next keep alive
    Private KeepAliveCounter As Integer = 5

    ' How long until we next check our internet connection
    Private InternetPingCounter As Integer = 1

    ' This is to control the out thread from a RACE condition
    Private FLAG_StartingOutThread As Boolean = False

    ' These are the public variables
    Public Property MyForm As MainWindow
        Get
            Return _MyForm
        End Get
        Set(value As MainWindow)
            _MyForm = value
        End Set
    End Property

    ' Bindable property which shows on the GUI forms, what the event is called
    Public Property EventName As String
        Get
            Return _EventName
        End Get
        Set(value As String)
            _EventName = value
            OnPropertyChanged("EventName")
        End Set
    End Property


    ' Contains a list of all readers at the station
    ' This also is the holder for the readers checkpoint and serialised into 
    ' XML for writing to HDD on shutdown
    Public Property Settings As mSettings
        Get
            Return _Settings
        End Get
        Set(value As mSettings)
            _Settings = value
            OnPropertyChanged("Settings")
        End Set
    End Property
    Private _Settings As mSettings

    ' Bindable property which shows on the GUI forms, what software version is running
    Public Property FormHeader As String
        Get
            Return _FormHeader
        End Get
        Set(value As String)
            _FormHeader = value
            OnPropertyChanged("FormHeader")
        End Set
    End Property
    Private _FormHeader As String = "pelviRia Wiz Remote Client 2."

    ' Bindable connection to the GUI that allows us to log program events to user
    Public Property LogString As ObservableCollection(Of String)
        Get
            Return _LogString
        End Get
        Set(value As ObservableCollection(Of String))
            _LogString = value
            OnPropertyChanged("LogString")
        End Set
    End Property
    Private _LogString As New ObservableCollection(Of String)

    ' This contains a list of all checkpoints at this station.  To access readers,
    ' you must access them via R.Readers.Readers
    Public Property Checkpoints As ObservableCollection(Of mCheckpointObject)
        Get
            Return _Checkpoints
        End Get
        Set(value As ObservableCollection(Of mCheckpointObject))
            _Checkpoints = value
            OnPropertyChanged("Checkpoints")
        End Set
    End Property
    Private _Checkpoints As New ObservableCollection(Of mCheckpointObject)

    ' String which contains the name of the event of which we are competing
    Private _EventName As String

    ' The main class which plots the graph and holds the data
    Public Property MyTimeDiffPlotView As PlotModel
        Get
            Return _MyTimeDiffPlotView
        End Get
        Set(value As PlotModel)
            _MyTimeDiffPlotView = value
            OnPropertyChanged("MyTimeDiffPlotView")
        End Set
    End Property
    Private _MyTimeDiffPlotView As PlotModel

    Public Property TagsRead As Integer
        Get
            Return _TagsRead
        End Get
        Set(value As Integer)
            _TagsRead = value
            OnPropertyChanged("TagsRead")
        End Set
    End Property
    Private _TagsRead As Integer

    ' Number of tags waiting for sending.  Including current  tags being sent
    Public Property TagsSending As Integer
        Get
            Return _TagsSending
        End Get
        Set(value As Integer)
            _TagsSending = value
            OnPropertyChanged("TagsSending")
        End Set
    End Property
    Private _TagsSending As Integer

    Public Property TagsSend As Integer
        Get
            Return _TagsSend
        End Get
        Set(value As Integer)
            _TagsSend = value
            OnPropertyChanged("TagsSend")
        End Set
    End Property
    Private _TagsSend As Integer

    ' Bool of if we have a valid internet connection to the outside world (google)
    Public Property InternetConnected As Boolean
        Get
            Return _InternetConnected
        End Get
        Set(value As Boolean)
            _InternetConnected = value
            OnPropertyChanged("InternetConnected")
        End Set
    End Property
    Private _InternetConnected As Boolean = False

    ' Holder for our chart controll with internete pings
    Public Property MyInternetPingPlotView As PlotModel
        Get
            Return _MyInternetPingPlotView
        End Get
        Set(value As PlotModel)
            _MyInternetPingPlotView = value
            OnPropertyChanged("MyInternetPingPlotView")
        End Set
    End Property
    Private _MyInternetPingPlotView As PlotModel

    ' Holder for our chart, showing our clock ping history when we saleafy
    Private _ChartInternetPing As New ObservableCollection(Of DataPoint)

    ' Holds our internet pings over time
    Public Property InternetPingTimes As List(Of Long)
        Get
            Return _InternetPingTimes
        End Get
        Set(value As List(Of Long))
            _InternetPingTimes = value
            OnPropertyChanged("InternetPingTimes")
        End Set
    End Property
    Private _InternetPingTimes As New List(Of Long)

    ' Current internet ping average
    Public Property AvgInterNetPing As Long
        Get
            Return _AvgInterNetPing
        End Get
        Set(value As Long)
            _AvgInterNetPing = value
            OnPropertyChanged("AvgInterNetPing")
            ' TTPing is built from AvgInterNetPing, so the tooltip is refreshed with it.
            OnPropertyChanged("TTPing")
        End Set
    End Property
    Private _AvgInterNetPing As Long

    ' Tooltip on our "Ping chart"
    Public ReadOnly Property TTPing As String
        Get

            ' Failed pings also add entries, so the count can be above zero while the average is
            ' 0.
            If InternetPingTimes.Count > 0 Then
                Return "Average internet ping time is " & AvgInterNetPing & "ms."
            Else
                Return "Awaiting a successful ping to the internet."
            End If

        End Get
    End Property

#Region "Methods and functions"
    ' Downloads the list of all current tags seen by the FSLS hardware.
    Public Sub DownloadAllFSLS()

        For Each C As mCheckpointObject In Checkpoints
            For Each R As mReaderObject In C.Readers
                ' Readers that are not connected are skipped.
                If R.isConnected Then
                    R.DownloadFSLS()
                End If
            Next
        Next

    End Sub

    ' Generates the plot control
    Public Sub GeneratePlot()

        Me.MyTimeDiffPlotView = New PlotModel
        With MyTimeDiffPlotView
            .Title = "Time drift on readers"
            .TitleFontSize = 8
            .IsLegendVisible = True
            .LegendPosition = LegendPosition.BottomLeft

            Dim dataAxis As New OxyPlot.Axes.DateTimeAxis
            With dataAxis
                .Title = "Time"
                .FontSize = 8
            End With
            .Axes.Add(dataAxis)


            Dim dataAxis2 As New OxyPlot.Axes.LinearAxis
            With dataAxis2
                .Position = OxyPlot.Axes.AxisPosition.Left
                .Title = "Drift in seconds"
                .TitleFontSize = 8
                .Key = "T"
            End With
            .Axes.Add(dataAxis2)


            ' Add values into our chart
            Dim readerSeries As OxyPlot.Series.LineSeries
            For Each C As mCheckpointObject In Checkpoints
                ' There is one series per reader, bound to that reader's own drift collection.
                ' Readers added later are not charted until this is called again.
                For Each R As mReaderObject In C.Readers
                    readerSeries = New OxyPlot.Series.LineSeries
                    readerSeries.Title = R.ReaderName
                    readerSeries.FontSize = 8
                    ' The key "T" ties every reader's series to the left drift axis.
                    readerSeries.YAxisKey = "T"
                    readerSeries.ItemsSource = R.ChartReaderTimeDiff
                    .Series.Add(readerSeries)
                Next
            Next
        End With

    End Sub

    'Receives a text input from the outside world.
    Public Sub ReceiveTag(sIn As String)
        Dim bTagSuccess As Boolean = False
        TagsRead += 1

        Try
            OutBuffer.Add(sIn)
            bTagSuccess = True
        Catch ex As Exception
            LogIt("Unable to add tag to buffer", ex.Message & vbCrLf & sIn)
        End Try

        If bTagSuccess Then
            ' The send thread ends whenever the buffer runs empty, so every tag that is added has
            ' to check the thread and start it again if it has stopped. The check is locked
            ' against the send thread's last look at the buffer.
            SyncLock OutBuffer
                If threadOut Is Nothing Then
                    StartOutThread()
                Else
                    If threadOut.IsAlive = False Then
                        StartOutThread()
                    End If
                End If
            End SyncLock
        End If
    End Sub

    ' Parses an incoming command from the cloud
    Private Sub ParseCommands(cs As wsMain.mStationCommandObject)

        LogIt("Recevend a remote command from pelviRia Wiz [" & cs.CommandType & "] for [" & cs.CommandTarget & "].", "")

        ' Connect and Disconnect act only when the reader's state needs changing. SyncTime and
        ' DownloadFSLS are sent whether or not the reader is connected, and unknown command types
        ' are ignored.
        Select Case cs.CommandType
            Case "PopupMessage"
                LogIt("Message received!", cs.CommandPayload)

            Case "Connect"
                For Each C As mCheckpointObject In Checkpoints
                    For Each R As mReaderObject In C.Readers
                        If R.ReaderIP.ToString = cs.CommandTarget Or R.ReaderName = cs.CommandTarget Then
                            If R.isConnected = False Then
                                R.Connect()
                            End If
                            ' Exit For leaves only the reader loop, so the other checkpoints are
                            ' still searched. A reader whose name or IP matches in several
                            ' checkpoints gets the command in each.
                            Exit For
                        End If
                    Next
                Next

            Case "Disconnect"
                For Each C As mCheckpointObject In Checkpoints
                    For Each R As mReaderObject In C.Readers
                        If R.ReaderIP.ToString = cs.CommandTarget Or R.ReaderName = cs.CommandTarget Then
                            If R.isConnected = True Then
                                R.Disconnect()
                            End If
                            Exit For
                        End If
                    Next
                Next

            Case "SyncTime"
                For Each C As mCheckpointObject In Checkpoints
                    For Each R As mReaderObject In C.Readers
                        If R.ReaderIP.ToString = cs.CommandTarget Or R.ReaderName = cs.CommandTarget Then
                            R.SyncReaderTime()
                            Exit For
                        End If
                    Next
                Next

            Case "DownloadFSLS"
                For Each C As mCheckpointObject In Checkpoints
                    For Each R As mReaderObject In C.Readers
                        If R.ReaderIP.ToString = cs.CommandTarget Or R.ReaderName = cs.CommandTarget Then
                            R.DownloadFSLS()
                            Exit For
                        End If
                    Next
                Next

        End Select

    End Sub

    ' Returns all readers at the station, usefoul for our keep alives
    Public Function GetReadersForKeepAlive() As wsMain.mReaderObject()
        Dim readers As New List(Of wsMain.mReaderObject)

        ' Readers are flattened in checkpoint order, then in reader order within each checkpoint.
        For Each C As mCheckpointObject In Checkpoints
            For Each R As mReaderObject In C.Readers
                readers.Add(R.ToWebObject)
            Next
        Next

        Return readers.ToArray
    End Function

    Public Sub CheckAndStartOutThread()
        ' While the flag is set, any further call returns without starting a thread.
        SyncLock OutBuffer
            If Me.FLAG_StartingOutThread = False Then
                Me.FLAG_StartingOutThread = True

                If threadOut Is Nothing Then
                    StartOutThread()
                Else
                    If threadOut.IsAlive = False Then
                        StartOutThread()
                    End If
                End If

                Me.FLAG_StartingOutThread = False
            End If
        End SyncLock
    End Sub

    ' Starts our thread which sends our tags to the webservice
    Private Sub StartOutThread()
        Try
            ' A new Thread is a foreground thread by default, so the process keeps running while
            ' it is still sending.
            threadOut = New Thread(AddressOf threadprocSendData)
            threadOut.Start()
        Catch ex As Exception
            LogIt("Error starting OUT thread:", ex.Message)
        End Try
    End Sub

    ' Generates the pin chart data
    Public Sub GeneratePingChart()

        ' Set up our new chart!
        Dim dCat As New OxyPlot.Axes.CategoryAxis
        dCat.Position = OxyPlot.Axes.AxisPosition.Bottom
        dCat.MajorGridlineStyle = LineStyle.None
        dCat.MinorGridlineStyle = LineStyle.None
        ' Six empty labels give the category axis six unnamed slots for the columns.
        dCat.Labels.Add("")
        dCat.Labels.Add("")
        dCat.Labels.Add("")
        dCat.Labels.Add("")
        dCat.Labels.Add("")
        dCat.Labels.Add("")
        ' For the Y axis
        Dim dLin As New OxyPlot.Axes.LinearAxis
        dLin.Position = OxyPlot.Axes.AxisPosition.Left
        dLin.MajorGridlineStyle = LineStyle.None
        dLin.MinorGridlineStyle = LineStyle.None

        ' And make a series
        Dim columnSeries As New OxyPlot.Series.ColumnSeries

        ' Add the last ten pings
        For Each ping As Long In InternetPingTimes
            ' A category index of -1 places each column by its order in the series. Pings are
            ' inserted at the front, so the newest is the leftmost column.
            Dim CI As New OxyPlot.Series.ColumnItem(ping, -1)

            ' Add in our colours
            If InternetConnected = False Then
                CI.Color = OxyColors.Red
            Else
                If ping = 0 Then
                    CI.Color = OxyColors.Red
                ElseIf ping < 1000 Then
                    CI.Color = OxyColors.Green
                Else
                    CI.Color = OxyColors.Orange
                End If
            End If

            columnSeries.Items.Add(CI)
        Next

        ' Set up our new plot model!
        MyInternetPingPlotView = New PlotModel
        With MyInternetPingPlotView
            .Background = OxyColors.Transparent
            If InternetConnected = False Then
                .PlotAreaBorderColor = OxyColors.Red
            Else
                .PlotAreaBorderColor = OxyColors.Orange
            End If

            .IsLegendVisible = False

            ' Add our axis and series
            .Axes.Add(dCat)
            .Axes.Add(dLin)
            .Series.Add(columnSeries)

            ' Redraw the plot as we've updated the data
            .InvalidatePlot(True)
        End With

    End Sub

    Public Sub LogIt(sSubject As String, sBody As String)
        ' Logs an line in our log
        Try

            Dim sLog As String = Now.ToLongTimeString & " :: " & sSubject
            If sBody <> "" Then
                ' Each line of the body is indented by one tab beneath the subject line.
                sLog = sLog & vbCrLf & vbTab & Replace(sBody, vbCrLf, vbCrLf & vbTab, 1, -1, CompareMethod.Text)
            End If

            ' Add it to our UI
            ' Invoke blocks the calling thread until the UI thread has added the line.
            My.Application.Dispatcher.Invoke(
                Sub()
                    ' The newest entry goes first and the list is cut back to 200 entries.
                    LogString.Insert(0, sLog)
                    If LogString.Count > 200 Then
                        LogString.RemoveAt(LogString.Count - 1)
                    End If
                End Sub, Windows.Threading.DispatcherPriority.Normal)

            ' Add it to the HDD
            sLog = sLog & vbCrLf

            ' The log is appended to Debug.txt. Any error, including a missing folder, is
            ' swallowed after the UI entry has been added.
            Using writer As New StreamWriter(Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\" & Settings.ApplicationName & "\Debug.txt", True)
                writer.Write(sLog)
                writer.Flush()
                writer.Close()
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ' Thread which picks up items in the outbuffer and sends them off to be dispatched
    Private Sub threadprocSendData()

        Dim thisTagList As New List(Of String)
        Dim iTags As Integer = 0

        ' The loop runs until the buffer is empty, so the thread ends once there is nothing left
        ' to send and a later tag has to start a new thread. Failed batches are put back into the
        ' buffer, which keeps the loop going until the web service accepts them.
        Do While OutBuffer.Count > 0
            Dim a As Integer = 300
            iTags = 0
            ' Each batch holds at most 300 non-blank tags. Blank or whitespace-only entries are
            ' taken out of the buffer and dropped without counting towards the 300.
            While OutBuffer.Count > 0 And a > 0
                Dim sToSend As String = ""
                If OutBuffer.TryTake(sToSend, bufferTimeout) Then
                    If Trim(sToSend) = "" Then

                    Else
                        thisTagList.Add(sToSend)
                        a -= 1
                    End If

                End If
                iTags += 1
            End While

            If iTags > 0 Then
                ' Dispatcher.Invoke runs this on the UI thread, because these properties are bound
                ' to the form. The send thread waits until it has finished.
                My.Application.Dispatcher.Invoke(Sub() TagsSending = iTags, Windows.Threading.DispatcherPriority.Normal)
            End If

            If thisTagList.Count > 0 Then
                Dim bRetryNeeded As Boolean

                ' Now we have our taglist, convert it to a mbasetag
                Dim listTagsToSend As New List(Of mBaseTag)

                For Each S As String In thisTagList
                    Dim ToAdd As New mBaseTag
                    ' An input of the form "tag;checkpoint" is split into its parts, so
                    ' "ABC123;Finish" gives Tag "ABC123" and Checkpoint "Finish". Any fields after
                    ' the second are ignored, and input with no ';' is sent with an empty
                    ' checkpoint.
                    If InStr(S, ";") <> 0 Then
                        Dim sS() As String = S.Split(";"c)
                        ToAdd.Checkpoint = sS(1)
                        ToAdd.Tag = sS(0)
                    Else
                        ToAdd.Checkpoint = ""
                        ToAdd.Tag = S
                    End If
                    listTagsToSend.Add(ToAdd)
                Next

                Dim client As IiPicoWizRemoteWebServiceClient
                Try
                    client = New IiPicoWizRemoteWebServiceClient
                    Settings.SetServiceAddress(client.Endpoint)
                    Dim bSuccess As Boolean = client.WriteData(Settings.WebToken, listTagsToSend.ToArray)
                    If bSuccess Then
                        My.Application.Dispatcher.Invoke(Sub()
                                                             TagsSend += TagsSending
                                                             TagsSending = 0
                                                         End Sub, Windows.Threading.DispatcherPriority.Normal)
                    Else
                        bRetryNeeded = True
                    End If
                Catch ex As Exception
                    bRetryNeeded = True
                    LogIt("Unable to send data, webservice down? Retrying in 1 second.", ex.Message)
                End Try

                ' Close is in its own Try because closing a faulted WCF channel throws. client is
                ' Nothing if the constructor itself failed.
                Try
                    If client IsNot Nothing Then
                        client.Close()
                    End If
                Catch ex As Exception

                End Try


                ' If the webservice fails, try again
                If bRetryNeeded Then
                    LogIt("No, it seems to be webservice error, retrying in 1 second.", "")

                    iTags = 0
                    ' The whole batch goes back into the buffer, so after the one second pause the
                    ' same tags are sent again in the next pass of the outer loop.
                    For Each S As String In thisTagList
                        Try
                            OutBuffer.Add(S)
                            iTags -= 1
                        Catch ex As Exception

                        End Try
                    Next
                    My.Application.Dispatcher.Invoke(Sub() TagsSending = 0, Windows.Threading.DispatcherPriority.Normal)

                    Thread.Sleep(1000)
                    bRetryNeeded = False
                End If

                thisTagList.Clear()

            End If

        Loop
        My.Application.Dispatcher.Invoke(Sub() TagsSending = 0, Windows.Threading.DispatcherPriority.Normal)

        ' A tag added after the loop found the buffer empty saw this thread still alive, so it is
        ' handed to a new thread here
        SyncLock OutBuffer
            threadOut = Nothing
            If OutBuffer.Count > 0 Then StartOutThread()
        End SyncLock

    End Sub

    ' Main app loop, everything run from here basically
    Private Sub MyTimer_Tick(sender As Object, e As EventArgs)
        ' The timer is stopped while a tick runs so ticks cannot overlap. The Async Subs called
        ' below return at their first Await, so their web calls can still be running after the
        ' timer restarts.
        MyTimer.Stop()

        ' THis makes sure that we have our timer clock set to one second, and also
        ' fires the Get Config call
        If MyTimer.Interval <> New TimeSpan(0, 0, 1) Then
            MyTimer.Interval = New TimeSpan(0, 0, 1)
            GetMyConfig()
        End If

        ' Our counter which downloads our configuration every x seconds
        GetConfigCounter -= 1
        If GetConfigCounter <= 0 Then
            GetConfigCounter = Settings.GetConfigTime
            GetMyConfig()
        Else
            ' Do a keep alive every 5 seconds
            If KeepAliveCounter <= 0 Then
                DoKeepAlive()
                KeepAliveCounter = 5
            Else
                KeepAliveCounter -= 1
            End If
        End If

        ' Check our internet connecction
        If InternetPingCounter <= 0 Then
            TestInternetConnection()
            InternetPingCounter = 11
        End If
        InternetPingCounter -= 1

        MyTimer.Start()
    End Sub

    ' Add the commands to our different bind methods
    Private Sub WireupCommands()
    End Sub

#End Region

    Public Sub New(DF As MainWindow)
        ' This initialises our main class
        MyForm = DF

        ' Create our settings
        Me.Settings = New mSettings(Me)

        ' This wires up our commands
        Call WireupCommands()

        ' Get an event name
        If Me.Settings.Licence = "" Then
            ' If the box is cancelled or left empty, the licence stays empty and the login below
            ' uses it as it is.
            Dim sX As String = InputBox("Please enter your pelviRia Wiz Licence code here to continue.")
            If sX <> "" Then
                Me.Settings.Licence = sX
            End If
        End If

        GetConfigCounter = Me.Settings.GetConfigTime
        Me.FormHeader = "pelviRia Wiz Remote Client - Build 2." & iBuildNo
        LogIt("pelviRia Wiz Remote Client has started", "")

        ' Run our main loop!
        MyTimer = New Windows.Threading.DispatcherTimer
        ' A short first interval makes the first tick, and with it the first config download,
        ' happen soon after start-up.
        MyTimer.Interval = New TimeSpan(0, 0, 0, 0, 100)
        AddHandler MyTimer.Tick, AddressOf Me.MyTimer_Tick
        MyTimer.Start()
    End Sub

    Public Sub AppClosing()
        For Each C As mCheckpointObject In Checkpoints
            For Each R As mReaderObject In C.Readers
                ' Only connected readers are disconnected.
                If R.isConnected Then R.Disconnect()
            Next
        Next

    End Sub

    ' Sends our keep alive with the station status to the webservice
    Private Async Sub DoKeepAlive()
        Dim sI As String = "DoKeepAlive :: "

        ' Create our data block
        Dim TTData As New mKeepAliveData
        Dim DInternetPing As New List(Of Double)
        Dim sLog As String = ""

        ' Get the last five log items
        Dim i As Integer = 0
        For Each S As String In Me.LogString
            sLog = sLog & S & vbCrLf
            ' The loop exits after adding the entry where i is 5, so up to six of the newest log
            ' lines are sent. LogString is newest first.
            If i = 5 Then
                Exit For
            Else
                i += 1
            End If
        Next

        ' Add our key object
        Dim TTKey As New mKeyObject
        TTKey.StationGUID = Settings.StationGUID

        ' Add the station's pings, newest first
        For Each ping As Long In InternetPingTimes
            DInternetPing.Add(ping)
        Next

        ' Set our main keepalive
        TTData.InternetPings = DInternetPing.ToArray
        ' The station clock is sent as local-time ticks.
        TTData.StationTime = DateAndTime.Now.Ticks
        TTData.KeyObject = TTKey
        TTData.Log = sLog
        TTData.Readers = GetReadersForKeepAlive()
        TTData.TagsRead = TagsRead
        TTData.TagsSend = TagsSend
        TTData.TagsSending = TagsSending

        ' Now lets do the keep alive
        Dim client As IiPicoWizRemoteWebServiceClient
        client = New IiPicoWizRemoteWebServiceClient
        Dim TTResult As mKeepAliveResonseObject = Nothing
        Try
            Settings.SetServiceAddress(client.Endpoint)
            TTResult = Await client.KeepAliveAsync(Settings.WebToken, TTData)

        Catch ex As Exception
            LogIt(sI & "Error sending Keepalive", ex.Message)
        End Try

        Try
            client.Close()
        Catch ex As Exception

        End Try

        ' Now we have our response, lets process it

        ' Add in the commands we are woken up for
        Try
            ' Commands are only run when a keep-alive reply came back. A failed call skips them
            ' until the next keep-alive.
            If TTResult IsNot Nothing Then
                For Each comm As wsMain.mStationCommandObject In TTResult.StationCommands
                    ParseCommands(comm)
                Next
            End If
        Catch ex As Exception
            LogIt(sI & "Error parsing Keepalive", ex.Message)
        End Try

    End Sub

    ' Downloads our event configuration from the internet
    Private Async Sub GetMyConfig()
        Dim client As IiPicoWizRemoteWebServiceClient
        client = New IiPicoWizRemoteWebServiceClient
        Dim Tconfig As wsMain.ConfigurationObject
        Dim bSuccess As Boolean = False
        Dim ToDelete As New List(Of Integer)
        Dim i As Integer = 0

        ' Attempt to log in. If this fails, then we ahve a connection issue
        Try
            ' If the login fails or returns no config, the exception is caught and bSuccess stays
            ' False. The checkpoint list is then left untouched.
            Settings.SetServiceAddress(client.Endpoint)
            Tconfig = Await client.LoginAsync(Settings.Licence, Settings.StationGUID, Environment.MachineName)

            ' Reset our web token
            Settings.WebToken = Tconfig.WebToken

            ' Check if the event or the number of checkpoints has changed
            If (Tconfig.EventName <> Me.EventName) Or (Tconfig.RemoteConfiguration.Count <> Checkpoints.Count) Then
                LogIt("Config has changed.",
                        "WebToken:" & vbTab & vbTab & Settings.WebToken &
                        vbCrLf & "Event:" & vbTab & vbTab & vbTab & Tconfig.EventName &
                        vbCrLf & "Number of checkpoints:" & vbTab & Tconfig.RemoteConfiguration.Count)
            End If

            bSuccess = True
        Catch ex As Exception
            LogIt("Unable to download conifguration", ex.Message)
        End Try

        ' Destroy our service connection regardless of success or failure, no need to leave
        ' a connection open when we have no need
        Try
            client.Close()
        Catch ex As Exception

        End Try

        ' Exit the sub if the download failed, we sucessfully got an updated configuration from the webservice
        If bSuccess = False Then Exit Sub

        ' If the downloaded a valid event name, use that
        If Trim(Tconfig.EventName) = "" Then
            Me.EventName = "Not Configured"
        Else
            Me.EventName = Tconfig.EventName
        End If

        ' Set as default we have not checked any checkpoints
        For Each C As mCheckpointObject In Checkpoints
            C.isChecked = False
        Next

        ' Lets do a check and see if we have any valid checkpoints
        If Tconfig.RemoteConfiguration.Count > 0 Then
            For Each C1 As wsMain.mCheckpointObject In Tconfig.RemoteConfiguration
                ' Check our readers - if it's not in here, add it!
                Dim bCPFound As Boolean = False
                For Each C2 As mCheckpointObject In Checkpoints
                    ' Checkpoints are matched by name only. A matching checkpoint keeps its object
                    ' and has its readers updated, rather than being replaced.
                    If C2.CheckpointName = C1.CheckpointName Then
                        bCPFound = True

                        ' Update our readers based on the new config
                        C2.UpdateReaders(C1)

                        ' Mark it as checked as it's new
                        C2.isChecked = True

                        ' Exit the loop
                        Exit For
                    End If
                Next

                ' Add a new checkpoint if we have not found it.
                If bCPFound = False Then
                    Dim tToAdd As New mCheckpointObject(Me, C1)
                    tToAdd.isChecked = True
                    Checkpoints.Add(tToAdd)
                End If

            Next
        End If

        ' Remove checkpoints we do not have
        For Each C As mCheckpointObject In Checkpoints
            If C.isChecked = False Then
                ToDelete.Add(i)
            End If
            i += 1
        Next

        ' Reverse list of checkpoints to remove and remove
        Try
            ' Removing in descending index order keeps the earlier indices valid. With unchecked
            ' checkpoints at 1 and 3, index 3 is removed before index 1.
            ToDelete.Reverse()
        Catch ex As Exception

        End Try

        If ToDelete.Count > 0 Then
            For Each iDel As Integer In ToDelete
                Try
                    Checkpoints.RemoveAt(iDel)
                Catch ex As Exception
                    LogIt("Unable to remove checkpoint", ex.Message)
                End Try
            Next
        End If

        ' Chart the readers of the updated configuration
        GeneratePlot()

    End Sub

    ' Tests our internet connection
    Private Async Sub TestInternetConnection()
        Dim pinger As New Net.NetworkInformation.Ping
        Dim TTIconnect As Boolean = False
        Try
            ' The ping times out after 1500 ms.
            Dim reply As Net.NetworkInformation.PingReply = Await pinger.SendPingAsync(Net.IPAddress.Parse("8.8.4.4"), 1500)
            If reply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                TTIconnect = True
                InternetPingTimes.Insert(0, reply.RoundtripTime)
            Else
                TTIconnect = False
                LogIt("Internet connection is unavailable!", reply.Status.ToString())
                ' A failed ping is stored as 0. The chart shows it red and it lowers the average.
                ' An exception stores nothing.
                InternetPingTimes.Insert(0, 0)
            End If
        Catch ex As Exception
            LogIt("Internet connection down!", ex.Message)
        End Try

        InternetConnected = TTIconnect

        ' Only the last ten pings are kept
        If InternetPingTimes.Count > 10 Then InternetPingTimes.RemoveAt(10)

        ' Set the average ping
        If InternetPingTimes.Count > 0 Then
            ' Average returns a Double that is rounded into a Long. Pings of 20 and 25 give 22.5,
            ' which rounds to 22.
            AvgInterNetPing = InternetPingTimes.Average()
        Else
            AvgInterNetPing = 0
        End If

        ' Generate our chart
        GeneratePingChart()
    End Sub


End Class
