Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Windows.Threading
Imports OxyPlot

Partial Public Class mReaderObject
    Inherits mBase

    ''' <summary>
    ''' Supplies LogIt, Settings, OutBuffer, the shared TagsRead counter and CheckAndStartOutThread.
    ''' Both constructors set it, and it must be set before any connect, log or download.
    ''' </summary>
    Public Property MyParent As vmMainWindow
    ''' <summary>
    ''' Set True on the dispatcher when evt_DownloadFSLS begins. It is cleared on each failure path
    ''' of that method and again at the end of UploadFSLSFile.
    ''' </summary>
    Public Property isFileUploading As Boolean = False
    Public Const iconConnected = "/Remote Client V2;component/Images/OrbGreen.png"
    Public Const iconConnecting = "/Remote Client V2;component/Images/OrbYellow.png"
    Public Const iconDisconnected = "/Remote Client V2;component/Images/OrbRed.png"
    ''' <summary>
    ''' Tag lines waiting for the consumer thread; SendTag is the producer and evt_ParseThreads the
    ''' consumer. A SyncLock on this object also guards MyThread.
    ''' </summary>
    Private MyQueue As New BlockingCollection(Of String)
    ''' <summary>
    ''' The consumer thread that is running, or Nothing when none is. It is only replaced while
    ''' MyQueue is locked.
    ''' </summary>
    Private MyThread As Threading.Thread
    ''' <summary>
    ''' Temp path of the most recent FTP download, assigned just before the file is fetched.
    ''' </summary>
    Private DLFileName As String = ""

    ''' <summary>
    ''' Rolling windows of the last five Tx readings per channel, used by CalcTxAvgVoltage to smooth
    ''' the chart points.
    ''' </summary>
    Private Property ChartAvgTxA As New List(Of Double)
    Private Property ChartAvgTxB As New List(Of Double)
    ''' <summary>
    ''' Last five main battery voltages, averaged by CalcAvgVoltage before the percentage is
    ''' computed.
    ''' </summary>
    Private Property ChartVoltageAvg As New List(Of Double)

    ''' <summary>
    ''' Set by Disconnect and cleared by Connect. The tag loop and the control-port loop stop on it,
    ''' and the one-shot exchange stops logging send and receive errors while it is True.
    ''' </summary>
    Private StopReading As Boolean = False
    Public isChecked As Boolean = False
    ''' <summary>
    ''' Request flag read by the Elite time-control thread on each cycle; that thread clears it once
    ''' a date reply has been parsed.
    ''' </summary>
    Private EliteSetTime As Boolean = False
    ''' <summary>
    ''' Request flag for an Elite history clear. The thread clears it when a reply contains "History
    ''' cleared", and it only acts on it on cycles where no set-time is pending.
    ''' </summary>
    Private EliteSetClear As Boolean = False

    'Read TAGS thread
    Private TAGclient As New TcpClient
    Private TAGnetworkStream As NetworkStream
    Private TAGreader As StreamReader

    'ControlPort thread
    Private ControlClient As New TcpClient
    Private ControlNetworkStream As NetworkStream
    Private ControlReader As StreamReader

    'ReaderTimeSet
    Private ReaderSetClient As New TcpClient
    Private ReaderSetNetworkStream As NetworkStream
    Private ReaderSetWriter As StreamWriter
    Private ReaderSetReader As StreamReader
    ''' <summary>
    ''' Last command sent on port 9999. The one-shot exchange and the Elite thread both overwrite
    ''' it.
    ''' </summary>
    Private ReaderSetReaderCommand As String


#Region "Properties"
    Public Property ReaderIP As System.Net.IPAddress
        Get
            Return _ReaderIP
        End Get
        Set(value As System.Net.IPAddress)
            _ReaderIP = value
            OnPropertyChanged("ReaderIP")
        End Set
    End Property
    Public Property ReaderName As String
        Get
            Return _ReaderName
        End Get
        Set(value As String)
            _ReaderName = value
            OnPropertyChanged("ReaderName")
            OnPropertyChanged("ReaderHeader")
        End Set
    End Property
    ''' <summary>
    ''' With an empty checkpoint the joined text is " - New Reader", and Trim leaves "- New Reader";
    ''' with checkpoint "CP1" it gives "CP1 - New Reader".
    ''' </summary>
    Public ReadOnly Property ReaderHeader As String
        Get
            Return Trim(ReaderCheckpoint & " - " & ReaderName)
        End Get
    End Property

    Private _ReaderIP As System.Net.IPAddress
    Private _Port As Integer
    ''' <summary>
    ''' Elite readers always use 10000. For other types, ReaderMode All gives 10000 and FS, LS or
    ''' FS_LS give 10200. ReadTags reads this value when it connects, so changing type or mode takes
    ''' effect on the next connect.
    ''' </summary>
    Public ReadOnly Property Port As Integer
        Get
            If ReaderType = ReaderTypes.Elite Then
                Return 10000
            End If
            Select Case ReaderMode
                Case ReaderModes.All
                    Return 10000
                Case Else
                    Return 10200
            End Select
        End Get
    End Property
    Private _ReaderType As ReaderTypes = ReaderTypes.Unknown
    Public Property ReaderType As ReaderTypes
        Get
            Return _ReaderType
        End Get
        Set(value As ReaderTypes)
            _ReaderType = value
            ' OctalVisibility is computed from the type, so bindings on it are told to read it
            ' again.
            OnPropertyChanged("ReaderType")
            OnPropertyChanged("OctalVisibility")
        End Set
    End Property
    Private _ReaderMode As ReaderModes = ReaderModes.All
    Public Property ReaderMode As ReaderModes
        Get
            ' An Elite reader always reports All, whatever was stored. Its Port is therefore
            ' 10000, and ReadTags never filters its lines by FS or LS.
            If ReaderType = ReaderTypes.Elite Then
                Return ReaderModes.All
            End If
            Return _ReaderMode
        End Get
        Set(value As ReaderModes)
            _ReaderMode = value
            OnPropertyChanged("ReaderMode")
        End Set
    End Property
    Private _ReaderCheckpoint As String = ""
    Public Property ReaderCheckpoint As String
        Get
            Return _ReaderCheckpoint
        End Get
        Set(value As String)
            _ReaderCheckpoint = value
            OnPropertyChanged("ReaderCheckpoint")
            OnPropertyChanged("ReaderHeader")
        End Set
    End Property
    Private _ReaderName As String = "New Reader"
    Private _isConnected As Boolean = False
    Public Property isConnected As Boolean
        Get
            Return _isConnected
        End Get
        Set(value As Boolean)
            ' The icon and both button visibilities are computed from this flag, so each one gets
            ' its own change notification.
            _isConnected = value
            OnPropertyChanged("isConnected")
            OnPropertyChanged("isConnectedIcon")
            OnPropertyChanged("ShowConnectButton")
            OnPropertyChanged("ShowDisconnectButton")
        End Set
    End Property
    Public ReadOnly Property isConnectedIcon As String
        Get
            If isConnected = True Then
                Return iconConnected
            Else
                Return iconDisconnected
            End If
        End Get
    End Property
    Private _ReaderTimedrift As Double = 0
    Public Property ReaderTimedrift As Double
        Get
            Return _ReaderTimedrift
        End Get
        Set(value As Double)
            _ReaderTimedrift = value
            OnPropertyChanged("ReaderTimedrift")
            OnPropertyChanged("TimedriftString")
        End Set
    End Property
    ''' <summary>
    ''' A drift of exactly 0 shows as "--". This also covers the first five samples after a reset,
    ''' because ParseControlDate keeps the drift at 0 until there are more than five. For example,
    ''' 1.234 shows as "1.23" and -0.5 as "-0.50".
    ''' </summary>
    Public ReadOnly Property TimedriftString As String
        Get
            If ReaderTimedrift = 0 Then
                Return "--"
            End If
            Return Format(ReaderTimedrift, "0.00")
        End Get
    End Property
    ''' <summary>
    ''' Drift samples in seconds, each the reader time minus the local time; at most 20 are kept. It
    ''' is changed inside the dispatcher call in ParseControlDate and cleared by SyncReaderTime.
    ''' </summary>
    Private Property TimeDiffList As New List(Of Double)

    Private _ReaderSetIsBusy As Boolean = False
    ''' <summary>
    ''' Held True while an Octal one-shot exchange runs. SyncReaderTime and ClearReader return at
    ''' once while it is set, so two exchanges cannot share the ReaderSet fields.
    ''' </summary>
    Public Property ReaderSetIsBusy As Boolean
        Get
            Return _ReaderSetIsBusy
        End Get
        Set(value As Boolean)
            _ReaderSetIsBusy = value
            OnPropertyChanged("ReaderSetIsBusy")
        End Set
    End Property

    Public Property MainBatteryVoltage As Double
        Get
            Return _MainBatteryVoltage
        End Get
        Set(value As Double)
            _MainBatteryVoltage = value
            OnPropertyChanged("MainBatteryVoltage")
        End Set
    End Property
    Private _MainBatteryVoltage As Double
    Public Property MainBatteryPerc As Double
        Get
            Return _MainBatteryPerc
        End Get
        Set(value As Double)
            _MainBatteryPerc = value
            OnPropertyChanged("MainBatteryPerc")
        End Set
    End Property
    Private _MainBatteryPerc As Double
    Public Property MainBatteryCurrent As Double
        Get
            Return _MainBatteryCurrent
        End Get
        Set(value As Double)
            _MainBatteryCurrent = value
            OnPropertyChanged("MainBatteryCurrent")
        End Set
    End Property
    Private _MainBatteryCurrent As Double
    Public Property HDSpaceUsed As Integer
        Get
            Return _HDSpaceUsed
        End Get
        Set(value As Integer)
            _HDSpaceUsed = value
            OnPropertyChanged("HDSpaceUsed")
        End Set
    End Property
    Private _HDSpaceUsed As Integer
    Public Property HDSpaceAvailable As Integer
        Get
            Return _HDSpaceAvailable
        End Get
        Set(value As Integer)
            _HDSpaceAvailable = value
            OnPropertyChanged("HDSpaceAvailable")
        End Set
    End Property
    Private _HDSpaceAvailable As Integer
    Public Property DeltaBattery As Double
        Get
            Return _DeltaBattery
        End Get
        Set(value As Double)
            _DeltaBattery = value
            OnPropertyChanged("DeltaBattery")
        End Set
    End Property
    Private _DeltaBattery As Double
    Public Property ChannelB As Integer
        Get
            Return _ChannelB
        End Get
        Set(value As Integer)
            _ChannelB = value
            OnPropertyChanged("ChannelB")
        End Set
    End Property
    Private _ChannelB As Integer
    Public Property ChannelA As Integer
        Get
            Return _ChannelA
        End Get
        Set(value As Integer)
            _ChannelA = value
            OnPropertyChanged("ChannelA")
        End Set
    End Property
    Private _ChannelA As Integer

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

    Public Property ChartReaderTimeDiff As ObservableCollection(Of DataPoint)
        Set(value As ObservableCollection(Of DataPoint))
            _ChartReaderTimeDiff = value
            OnPropertyChanged("ChartReaderTimeDiff")
        End Set
        Get
            Return _ChartReaderTimeDiff
        End Get
    End Property
    Public Property ChartMainBatteryPerc As ObservableCollection(Of DataPoint)
        Set(value As ObservableCollection(Of DataPoint))
            _ChartMainBatteryPerc = value
            OnPropertyChanged("ChartMainBatteryPerc")
        End Set
        Get
            Return _ChartMainBatteryPerc
        End Get
    End Property
    Public Property ChartTxChannelA As ObservableCollection(Of DataPoint)
        Set(value As ObservableCollection(Of DataPoint))
            _ChartTxChannelA = value
            OnPropertyChanged("ChartTxChannelA")
        End Set
        Get
            Return _ChartTxChannelA
        End Get
    End Property
    Public Property ChartTxChannelB As ObservableCollection(Of DataPoint)
        Set(value As ObservableCollection(Of DataPoint))
            _ChartTxChannelB = value
            OnPropertyChanged("ChartTxChannelB")
        End Set
        Get
            Return _ChartTxChannelB
        End Get
    End Property
    Private _ChartReaderTimeDiff As New ObservableCollection(Of DataPoint)
    Private _ChartMainBatteryPerc As New ObservableCollection(Of DataPoint)
    Private _ChartTxChannelA As New ObservableCollection(Of DataPoint)
    Private _ChartTxChannelB As New ObservableCollection(Of DataPoint)

    Public ReadOnly Property OctalVisibility As Visibility
        Get
            If ReaderType = ReaderTypes.Octal Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property ShowConnectButton As Visibility
        Get
            If Not isConnected Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property
    Public ReadOnly Property ShowDisconnectButton As Visibility
        Get
            If isConnected Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End Get
    End Property

#End Region
#Region "Public Methods"

    ''' <summary>
    ''' StopReading is reset first because Disconnect leaves it True, and both read loops would exit
    ''' at once otherwise. Lite readers only get the tag stream.
    ''' </summary>
    Public Sub Connect()
        StopReading = False
        ' ReadTags is Async Sub, so control comes back here at its first Await. The Elite thread
        ' or the control port is started while the tag connection is still being made.
        ReadTags()
        If ReaderType = ReaderTypes.Elite Then
            ReaderSetTimeconnectElite()
        ElseIf ReaderType = ReaderTypes.Octal Then
            ReaderControlPortConnect()
        End If
    End Sub

    ''' <summary>
    ''' IPAddress.Parse throws on text that is not an address, before type or mode are changed.
    ''' </summary>
    Public Sub Connect(ByVal IP As String, ByVal rdrType As ReaderTypes, ByVal rdrMode As ReaderModes)
        ReaderIP = System.Net.IPAddress.Parse(IP)
        ReaderType = rdrType
        ReaderMode = rdrMode
        Connect()
    End Sub
    Public Sub Disconnect()
        ' Set before the sockets are closed, so the faulting reads in ReadTags see it and do not
        ' log an error or keep looping.
        StopReading = True

        ' Each close has its own Try, so a reader that is Nothing because the reader never
        ' connected does not stop the later closes.
        Try
            TAGreader.Close()
        Catch ex As Exception

        End Try

        Try
            TAGnetworkStream.Close()
        Catch ex As Exception

        End Try

        Try
            TAGclient.Close()
        Catch ex As Exception

        End Try
        ' Closing ReaderSetClient ends the Elite thread's loop once Connected turns False, and the
        ' Octal control loop stops on StopReading or on the closed socket.
        If ReaderType = ReaderTypes.Elite Or ReaderType = ReaderTypes.Octal Then
            Try
                ControlClient.Close()
            Catch ex As Exception

            End Try


            Try
                ReaderSetClient.Close()
            Catch ex As Exception
            End Try
            If ReaderType = ReaderTypes.Elite Then
                Try
                    ' Only the reference is dropped; the thread finishes by itself once its socket
                    ' is no longer connected. SyncReaderTime then sees Nothing and uses the
                    ' one-shot exchange.
                    threadEliteTimeControl = Nothing
                Catch ex As Exception
                End Try
            End If

        End If

        isConnected = False
        ' ReaderIP must already be set, because its ToString is part of the message.
        MyParent.LogIt("Disconnected from " & ReaderIP.ToString, "")
    End Sub

    ''' <summary>
    ''' Builds a snapshot for the web service from the current property values; no socket is
    ''' touched.
    ''' </summary>
    Public Function ToWebObject() As wsMain.mReaderObject
        Dim response As New wsMain.mReaderObject
        response.ListOfPing = {}
        response.ReaderBatteryCurrent = MainBatteryCurrent
        response.ReaderBatteryVoltage = MainBatteryVoltage
        response.ReaderChannelAVoltage = ChannelA
        response.ReaderChannelBVoltage = ChannelB
        response.ReaderChargerConnected = False
        ' CStr of a Boolean gives "True" or "False".
        response.ReaderConnectionState = CStr(isConnected)
        response.ReaderDeltaBatteryVoltage = DeltaBattery
        response.ReaderIP = ReaderIP.ToString
        ' The check time is the local clock in ticks at the moment of the call, not the time of
        ' the last sample.
        response.ReaderLastTimeCheck = Now.Ticks
        response.ReaderMode = ReaderMode.ToString
        response.ReaderName = ReaderName
        response.ReaderTagsRead = TagsRead

        response.ReaderTimeDiff = ReaderTimedrift
        response.ReaderType = ReaderType.ToString

        Return response
    End Function

    ''' <summary>
    ''' Ignored while ReaderSetIsBusy is set. For Elite it sets EliteSetTime, which the running
    ''' time-control thread picks up on its next 5-second cycle; only when that thread is not
    ''' running does it start ReaderSetTimeconnect, which would replace the thread's socket. For
    ''' Octal it holds ReaderSetIsBusy until the one-shot exchange finishes.
    ''' </summary>
    Public Sub SyncReaderTime()
        If ReaderSetIsBusy = True Then
            Exit Sub
        End If
        If ReaderType = ReaderTypes.Elite Or ReaderType = ReaderTypes.Octal Then
            MyParent.LogIt("Time sync has started.", "Syncing reader time to laptop, this will take about 20 seconds.")
            ' The drift average starts over, so the value shown after a sync comes only from
            ' samples taken after it.
            TimeDiffList.Clear()
            ReaderTimedrift = 0
            If ReaderType = ReaderTypes.Elite Then
                EliteSetTime = True
                ' A running Elite thread takes the request through the flag. A new one-shot
                ' exchange is only started when no thread is alive, and its reply is not parsed
                ' here.
                If threadEliteTimeControl Is Nothing OrElse Not threadEliteTimeControl.IsAlive Then ReaderSetTimeconnect()
            ElseIf ReaderType = ReaderTypes.Octal Then
                ' The flag is set before the exchange starts, so a second click during the roughly
                ' one-second round trip is ignored.
                ReaderSetIsBusy = True
                ReaderSetTimeconnect()
            End If
        End If
    End Sub
    Public Sub ClearReader()
        If ReaderSetIsBusy = True Then
            Exit Sub
        End If
        If ReaderType = ReaderTypes.Elite Or ReaderType = ReaderTypes.Octal Then
            If ReaderType = ReaderTypes.Elite Then
                ' This only raises the flag, and no thread is started here, so nothing happens
                ' until an Elite thread is running. A pending set-time goes first, because the
                ' thread checks EliteSetTime before EliteSetClear.
                EliteSetClear = True
            ElseIf ReaderType = ReaderTypes.Octal Then
                ReaderSetIsBusy = True
                ReaderSetTimeconnect("clear_history")
            End If
        End If
    End Sub
    Private Sub ParseTimeSetReturnString(ByVal receivedString As String)
        'Format: Mon Jul 3 07:55:02 2017
        receivedString = Trim(Mid(receivedString, InStr(receivedString, " ", CompareMethod.Text)))
        Dim yrs As String = ""
        Dim mnth As String = StringToMonth(Trim(Mid(receivedString, 1, 3)))
        receivedString = Trim(Mid(receivedString, 4))
        Dim day As String = Make2(Trim(Mid(receivedString, 1, 2)))
        receivedString = Trim(Mid(receivedString, 3))
        Dim hrs As String = Make2(Trim(Mid(receivedString, 1, 2)))
        receivedString = Trim(Mid(receivedString, 4))
        Dim mns As String = Make2(Trim(Mid(receivedString, 1, 2)))
        receivedString = Trim(Mid(receivedString, 4))
        Dim scs As String = Make2(Trim(Mid(receivedString, 1, 2)))
        receivedString = Trim(Mid(receivedString, 5))
        yrs = Make2(Trim(receivedString))
        ' After the seconds are cut off, a four-digit year leaves three characters. For example,
        ' "2017" becomes "017" and then "17", so only the last two digits reach ParseControlDate.
        If Len(yrs) = 3 Then yrs = Mid(yrs, 2)

        'RECREATE THE NORMAL STRING AND CALL ORIGIONAL
        ParseControlDate(yrs & mnth & day & hrs & mns & scs)
    End Sub

    Private Function StringToMonth(ByVal Month As String, Optional ByVal isUsedToAdd As Boolean = True) As String
        ' An unknown or empty abbreviation gives "01". ToUpper makes the match ignore case.
        Dim mnth As String = "01"

        Select Case Month.ToUpper
            Case "JAN"
                mnth = "01"
            Case "FEB"
                mnth = "02"
            Case "MAR"
                mnth = "03"
            Case "APR"
                mnth = "04"
            Case "MAY"
                mnth = "05"
            Case "JUN"
                mnth = "06"
            Case "JUL"
                mnth = "07"
            Case "AUG"
                mnth = "08"
            Case "SEP"
                mnth = "09"
            Case "OCT"
                mnth = "10"
            Case "NOV"
                mnth = "11"
            Case "DEC"
                mnth = "12"
        End Select

        Return mnth
    End Function

    Private Sub ParseControlDate(ByVal sIn As String)
        ' The date is parsed on the calling thread. Only the list, the drift and the chart are
        ' changed inside the dispatcher call, so they are never touched from two threads at once.
        Dim ControlDate As Date = ParseReaderDate(sIn)

        My.Application.Dispatcher.Invoke(Sub()
                                              ' A positive sample means the reader clock is ahead
                                              ' of this machine. For example, a reader at 12:00:03
                                              ' read at local 12:00:00 gives +3.
                                              TimeDiffList.Add((ControlDate - Now).TotalSeconds)

                                              ' Keeps a sliding window: the 21st sample pushes out
                                              ' the oldest.
                                              If TimeDiffList.Count > 20 Then
                                                  TimeDiffList.RemoveAt(0)
                                              End If
                                              ' The drift is published only from the sixth sample
                                              ' on. Until then it is set to 0, which
                                              ' TimedriftString shows as "--".
                                              If TimeDiffList.Count > 5 Then
                                                  ReaderTimedrift = TimeDiffList.Average

                                              Else
                                                  ReaderTimedrift = 0
                                              End If

                                              ' One chart point per sample, including the zero
                                              ' values published before the sixth sample.
                                              ChartReaderTimeDiff.Add(New DataPoint(Axes.DateTimeAxis.ToDouble(Now), ReaderTimedrift))
                                          End Sub, DispatcherPriority.Normal)
    End Sub
    Private Sub ParseIncommingControlPortMessage(ByVal sIn As String)
        ' Every nonblank line, whatever its kind, is also read as a date from its first 12
        ' characters. Each line therefore adds a drift sample.
        If Trim(sIn) <> "" Then ParseControlDate(Mid(sIn, 1, 12))

        Try
            If Trim(sIn) <> "" Then

                Dim stemp As String = ""
                ' InStr returns a position, and any nonzero value counts as True. Text comparison
                ' ignores case, and the first match wins, so "SpaceAvailable" is tested before
                ' "SpaceUsed".
                If InStr(sIn, "Voltage", CompareMethod.Text) Then
                    'Voltage:
                    stemp = Mid(sIn, InStr(sIn, ":", CompareMethod.Text) + 1)
                    ' CDbl uses the current culture, so a decimal separator that differs from the
                    ' culture's makes it throw. The catch below then logs the line.
                    MainBatteryVoltage = CDbl(stemp)
                    Dim mavg As Double = CalcAvgVoltage(MainBatteryVoltage)
                    ' The percentage comes from the five-sample average, not from the raw reading,
                    ' so one noisy line moves it by at most a fifth of the jump.
                    MainBatteryPerc = CalcVoltagePerc(mavg)
                    ChartMainBatteryPerc.Add(New DataPoint(Axes.DateTimeAxis.ToDouble(Now), MainBatteryPerc))

                ElseIf InStr(sIn, "Current", CompareMethod.Text) Then
                    'Current (Amperes): 
                    stemp = Mid(sIn, InStr(sIn, ":", CompareMethod.Text) + 1)
                    ' Option Strict is off, so the text after the colon is converted on
                    ' assignment. Text that will not convert throws and is logged by the catch.
                    MainBatteryCurrent = stemp


                ElseIf InStr(sIn, "SpaceAvailable", CompareMethod.Text) Then
                    'SpaceAvailable: 
                    stemp = Mid(sIn, InStr(sIn, ":", CompareMethod.Text) + 1)
                    ' The last character of the value is dropped before the integer conversion.
                    stemp = Mid(stemp, 1, Len(stemp) - 1)
                    HDSpaceAvailable = stemp

                ElseIf InStr(sIn, "SpaceUsed", CompareMethod.Text) Then
                    'SpaceUsed: 
                    stemp = Mid(sIn, InStr(sIn, ":", CompareMethod.Text) + 1)
                    stemp = Mid(stemp, 1, Len(stemp) - 1)
                    HDSpaceUsed = stemp

                ElseIf InStr(sIn, "VBAT_Delta", CompareMethod.Text) Then
                    'VBAT_Delta:      
                    stemp = Mid(sIn, InStr(sIn, ":", CompareMethod.Text) + 1)
                    DeltaBattery = stemp

                ElseIf InStr(sIn, "Tx:TUNERPT", CompareMethod.Text) Then
                    'Tx:TUNERPT:,1,172,134,163,28,11,13255,119,192,0,119,0,000,0000,0000,0,00000,-19,-27,
                    stemp = Mid(sIn, InStr(sIn, ":", CompareMethod.Text) + 1)
                    ' Splitting the sample after its first colon gives "TUNERPT:", "1", "172",
                    ' "134", "163", "28", "11", "13255", "119" and so on. Index 5 is 28 and index
                    ' 8 is 119. A line with fewer than nine fields throws and is logged.
                    Dim sTemp2() As String = stemp.Split(","c)
                    ChannelA = sTemp2(5)
                    ChannelB = sTemp2(8)

                    ' The chart shows each channel averaged over its last five readings, while
                    ' ChannelA and ChannelB keep the raw values.
                    ChartTxChannelA.Add(New DataPoint(Axes.DateTimeAxis.ToDouble(Now), CalcTxAvgVoltage(ChartAvgTxA, ChannelA)))
                    ChartTxChannelB.Add(New DataPoint(Axes.DateTimeAxis.ToDouble(Now), CalcTxAvgVoltage(ChartAvgTxB, ChannelB)))

                End If

            End If
        Catch ex As Exception
            MyParent.LogIt("Unknown Control Message:", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps at most five values in the given list and returns their mean. For example,
    ''' [10,20,30,40,50] plus 60 becomes [20,30,40,50,60], and the result is 40.
    ''' </summary>
    Private Function CalcTxAvgVoltage(ByVal Tx As List(Of Double), ByVal NewVoltage As Double) As Double
        Dim result As Double = 0
        Dim cnt As Integer

        ' The oldest value is removed before the new one is added, so the list never holds more
        ' than five.
        If Tx.Count >= 5 Then Tx.RemoveAt(0)
        Tx.Add(NewVoltage)

        For Each dResult As Double In Tx
            result += dResult
            cnt += 1
        Next
        If cnt = 0 Then
            result = 0
        Else
            result = result / cnt

        End If

        Return result
    End Function

    Private Function CalcVoltagePerc(ByVal sIn As Double) As Double
        ' Linear scale: 11 V gives 0 and 12.35 V gives 100. For example, 11.675 V gives 0.675 /
        ' 0.0135 = 50. Results are capped at 100 only.
        Dim result As Double = ((sIn - 11) / 0.0135)
        If result > 100 Then result = 100
        Return result
    End Function

    Private Function CalcAvgVoltage(ByVal NewVoltage As Double) As Double
        Dim result As Double = 0
        Dim cnt As Integer

        ' Same five-value window as CalcTxAvgVoltage, but it always uses ChartVoltageAvg.
        If ChartVoltageAvg.Count >= 5 Then ChartVoltageAvg.RemoveAt(0)
        ChartVoltageAvg.Add(NewVoltage)

        For Each dResult As Double In ChartVoltageAvg
            result += dResult
            cnt += 1
        Next
        If cnt = 0 Then
            result = 0
        Else
            result = result / cnt

        End If

        Return result
    End Function

    ''' <summary>
    ''' Reads yymmddhhmmss as fixed two-digit fields and builds the date by adding offsets to
    ''' DateTime's default value (year 1).
    ''' </summary>
    Private Function ParseReaderDate(ByVal sIn As String) As Date
        Dim result As New DateTime
        Try


            ' All six conversions run before any Add. If any field is not numeric, the catch
            ' returns the default date unchanged.
            Dim yy As Integer = CInt(Mid(sIn, 1, 2))
            Dim mn As Integer = CInt(Mid(sIn, 3, 2))
            Dim dy As Integer = CInt(Mid(sIn, 5, 2))
            Dim hr As Integer = CInt(Mid(sIn, 7, 2))
            Dim mi As Integer = CInt(Mid(sIn, 9, 2))
            Dim se As Integer = CInt(Mid(sIn, 11, 2))

            ' Year 1 plus 1999 plus yy years gives year 2000 + yy; for example, yy = 17 gives
            ' 2017.
            result = result.AddYears(1999)
            result = result.AddYears(yy)
            ' Month and day are added as offsets instead of being set. An out-of-range value rolls
            ' over rather than throwing: month 13 becomes January of the next year, and day 31 of
            ' a 30-day month becomes the first of the next month.
            result = result.AddMonths(mn - 1)
            result = result.AddDays(dy - 1)
            result = result.AddHours(hr)
            result = result.AddMinutes(mi)
            result = result.AddSeconds(se)
        Catch ex As Exception

        End Try

        Return result
    End Function

    Public Sub DownloadFSLS()
        ' Lite readers are skipped.
        If Not ReaderType = ReaderTypes.Elite And Not ReaderType = ReaderTypes.Octal Then Exit Sub
        ' The FTP download blocks, so it runs on its own thread and the UI stays responsive.
        Dim FTPthread As New Threading.Thread(AddressOf evt_DownloadFSLS)
        FTPthread.Start()
    End Sub
    Public Sub UpdateReader(ByVal csWeb As wsMain.mReaderObject)
        ' Addresses are compared as text, so an address written differently in the incoming text
        ' can still cause a reconnect.
        If Not csWeb.ReaderIP = ReaderIP.ToString Then
            ' The connection state is saved before Disconnect clears isConnected, so it can be
            ' restored on the new address.
            Dim Status As Boolean = isConnected
            'Disconnect from current IP
            MyParent.LogIt("Updating IP address of reader " & ReaderName, "From [" & ReaderIP.ToString & "] to [" & csWeb.ReaderIP & "].")
            If isConnected Then
                Disconnect()
            End If

            'Assign new IP
            ReaderIP = Net.IPAddress.Parse(csWeb.ReaderIP)

            'If connected, re-connect to new IP
            If Status = True Then
                Connect()
            End If
        End If
        ' Type and mode are applied after any reconnect above, so that reconnect still uses the
        ' previous type, mode and Port.
        Select Case csWeb.ReaderType
            Case "Octal"
                ReaderType = ReaderTypes.Octal
            Case "Lite"
                ReaderType = ReaderTypes.Lite
            Case Else
                ' Any type text other than "Octal" or "Lite" gives Elite.
                ReaderType = ReaderTypes.Elite
        End Select
        Select Case csWeb.ReaderMode
            Case "FS"
                ReaderMode = ReaderModes.FS
            Case "LS"
                ReaderMode = ReaderModes.LS
            Case "FS_LS"
                ReaderMode = ReaderModes.FS_LS
            Case Else
                ' Any mode text other than "FS", "LS" or "FS_LS" gives All.
                ReaderMode = ReaderModes.All
        End Select
    End Sub

#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Producer side of the tag pipeline: it queues the line and makes sure a consumer thread is
    ''' running.
    ''' </summary>
    Private Sub SendTag(ByVal sTag As String)
        Dim bSuccess As Boolean = False
        Try
            ' If Add throws, the tag is dropped and no consumer is started for it.
            MyQueue.Add(sTag)
            bSuccess = True
        Catch ex As Exception

        End Try
        If bSuccess Then
            ' Locked against the consumer thread's last look at the queue
            SyncLock MyQueue
                ' A new consumer starts when there is none, or when the last one has ended but was
                ' not yet cleared; at most one is alive at a time.
                If MyThread Is Nothing Then
                    MyThread = New Threading.Thread(AddressOf evt_ParseThreads)
                    MyThread.Start()
                Else
                    If MyThread.IsAlive = False Then
                        MyThread = New Threading.Thread(AddressOf evt_ParseThreads)
                        MyThread.Start()
                    End If

                End If
            End SyncLock
        End If

    End Sub
    ''' <summary>
    ''' Appends to LogPath\Name.log, or to LogPath\Checkpoint - Name.log when a checkpoint is set;
    ''' for example, checkpoint "CP1" and name "R1" give "CP1 - R1.log".
    ''' </summary>
    Private Sub LogTag(ByVal sTag As String, Optional ByVal MultiLine As Boolean = False)
        Dim Filename As String
        If ReaderCheckpoint = "" Then
            Filename = MyParent.Settings.LogPath & "\" & ReaderName & ".log"
        Else
            Filename = MyParent.Settings.LogPath & "\" & ReaderCheckpoint & " - " & ReaderName & ".log"
        End If

        Try
            Using sw As New StreamWriter(Filename, True)
                ' A batch from evt_ParseThreads already ends each tag with a line break, so it is
                ' written as is; single tags get WriteLine.
                If MultiLine Then
                    sw.Write(sTag)
                Else
                    sw.WriteLine(sTag)
                End If
                sw.Flush()
                sw.Close()
            End Using
        Catch ex As Exception
            MyParent.LogIt("Unable to save tag to logfile:", MyParent.Settings.LogPath & "\" & ReaderName & ".log" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Pads a single character to two, for example "7" becomes "07". Longer text is unchanged, and
    ''' an empty string becomes "0".
    ''' </summary>
    Private Function Make2(ByVal strIn As String) As String
        Dim strOut As String = strIn
        If Len(strOut) < 2 Then strOut = "0" & strOut
        Return strOut
    End Function

    ''' <summary>
    ''' Consumer side of the tag pipeline; it runs until the queue is empty and then hands off or
    ''' ends.
    ''' </summary>
    Private Sub evt_ParseThreads()
        Dim msg As String = "evt_ParseThreads :: "
        Dim s As New List(Of String)
        Dim cnt As Integer
        Dim sLogTag As String = ""
        ' Each handover to OutBuffer waits at most 10 milliseconds.
        Dim TimeOutSpan As New TimeSpan(0, 0, 0, 0, 10)
        While MyQueue.Count > 0
            cnt = 0
            sLogTag = ""
            Try
                ' Everything queued so far is drained into one local batch, so a burst of tags
                ' goes through as one log write and one counter update.
                While MyQueue.Count > 0
                    s.Add(MyQueue.Take)
                End While
            Catch ex As Exception
                MyParent.LogIt(msg & "Unable to access tag buffer", ex.Message)
            End Try
            For Each sTag As String In s
                ' A tag OutBuffer will not take in time goes back into MyQueue. The outer loop
                ' then sees a nonzero count and tries again, so no tag is lost.
                If MyParent.OutBuffer.TryAdd(sTag, TimeOutSpan) = False Then
                    MyQueue.Add(sTag)
                Else
                    sLogTag &= sTag & vbCrLf
                    cnt += 1
                End If
            Next
            If cnt > 0 Then
                ' Only tags accepted by OutBuffer are logged and counted.
                LogTag(sLogTag, True)
                ' The counters are bound to the UI, so both increments run on the dispatcher.
                ' Invoke also waits for them before the next batch.
                My.Application.Dispatcher.Invoke(Sub()
                                                      MyParent.TagsRead += cnt
                                                      Me.TagsRead += cnt

                                                  End Sub, DispatcherPriority.Normal)

                ' Done after the batch is in OutBuffer, so the parent's sending thread finds work
                ' when it starts.
                MyParent.CheckAndStartOutThread()
            End If

            ' The batch list is reused across passes, so it is emptied before the next drain.
            s.Clear()
        End While

        ' A tag queued after the loop found the queue empty saw this thread still alive, so it is
        ' handed to a new thread here
        SyncLock MyQueue
            MyThread = Nothing
            If MyQueue.Count > 0 Then
                MyThread = New Threading.Thread(AddressOf evt_ParseThreads)
                MyThread.Start()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Worker thread body: fetch FS_LS.log, keep the cleaned lines in memory, write them to a .log
    ''' file, remove the .tmp file, then upload on the dispatcher.
    ''' </summary>
    Private Sub evt_DownloadFSLS()
        Dim DestinationFile As String = ""
        Dim Slog As String = ""

        'Create file targets
        Dim dFile As String = Now.Year & Make2(Now.Month) & Make2(Now.Day) & Make2(Now.Hour) & Make2(Now.Minute) & Make2(Now.Second)
        My.Application.Dispatcher.Invoke(Sub()
                                              isFileUploading = True
                                          End Sub, DispatcherPriority.Normal)

        ' Files go to TempFolder\Checkpoint-timestamp, with ".tmp" for the raw download and ".log"
        ' for the cleaned result.
        DestinationFile = MyParent.Settings.TempFolder & "\" & ReaderCheckpoint & "-" & dFile


        ' Try To delete the current file if it exists
        Try
            ' Kill deletes the file; a failure is ignored because the download overwrites the path
            ' anyway.
            If IO.File.Exists(DestinationFile) Then Kill(DestinationFile)
        Catch ex As Exception

        End Try
        ' Download the files from the reader
        Try
            Dim client As New WebClient()
            ' The file is always FS_LS.log at the FTP root of the reader address.
            Dim uriSource = New Uri("ftp://" & ReaderIP.ToString & "/FS_LS.log")

            DLFileName = DestinationFile & ".tmp"
            ' If the download throws, no .tmp exists. The reading step below then finds nothing,
            ' Slog stays empty and the flag is cleared again.
            client.DownloadFile(uriSource, DestinationFile & ".tmp")
            MyParent.LogIt("FS/LS files were downloaded from " & ReaderName, "")

        Catch ex As Exception
            MyParent.LogIt("Unable to download files from " & ReaderName, ex.Message)
            My.Application.Dispatcher.Invoke(Sub()
                                                  isFileUploading = False
                                              End Sub, DispatcherPriority.Normal)
        End Try
        'Clean the files / Read them:
        ' 1 - Delete blank lines
        ' 2 - Delete any line that starts with a ' single quote
        ' 3 - Delete any line that starts with / Forward slash
        ' 4 - Delete everything after the first occurance of FS or LS
        Try
            ' Try To Read the downloaded file
            If IO.File.Exists(DestinationFile & ".tmp") Then
                Dim sFile As New StreamReader(DestinationFile & ".tmp", Encoding.UTF8)
                Dim strLine As String
                Do
                    strLine = sFile.ReadLine
                    If Not strLine Is Nothing Then
                        strLine = Trim(strLine)
                        If Not strLine = "" Then
                            Dim sCheck As String = ""
                            ' Only lines cut at FS or LS get the checkpoint suffix; lines without
                            ' either are kept whole.
                            If Not ReaderCheckpoint = "" Then sCheck = ";" & ReaderCheckpoint
                            ' 2 - Delete any line that starts with a ' single quote
                            ' 3 - Delete any line that starts with / Forward slash
                            If Not Mid(strLine, 1, 1) = "'" And Not Mid(strLine, 1, 1) = "/" And Not Trim(Mid(strLine, 1, 1)) = "" Then
                                '4 - Delete everything after the first occurance of FS or LS
                                If strLine.Contains("FS") Then
                                    ' "FS" is checked before "LS". For example, "0123 12:00:00 FS
                                    ' x" with checkpoint "CP1" becomes "0123 12:00:00 ;CP1".
                                    strLine = Mid(strLine, 1, InStr(strLine, "FS", CompareMethod.Text) - 1) & sCheck
                                ElseIf strLine.Contains("LS") Then
                                    ' Same cut for LS, used only on lines that do not contain FS.
                                    strLine = Mid(strLine, 1, InStr(strLine, "LS", CompareMethod.Text) - 1) & sCheck
                                End If

                                'write the line back to the destination file
                                Slog &= strLine & vbCrLf
                            End If

                        End If
                    End If
                Loop Until strLine Is Nothing
                sFile.Close()
            End If
        Catch ex As Exception
        End Try


        'Write the cleaned file as: DestinationFile & ".log"
        If Not Slog = "" Then
            Try
                ' False overwrites any existing .log at this path rather than appending to it.
                Using sw As New StreamWriter(DestinationFile & ".log", False)
                    sw.Write(Slog)
                    sw.Flush()
                    sw.Close()
                End Using
            Catch ex As Exception
                MyParent.LogIt("Unable to save FS/LS files from " & ReaderName, ex.Message)
                ' A failed write leaves no .log, so the upload step below is skipped.
                My.Application.Dispatcher.Invoke(Sub() isFileUploading = False, DispatcherPriority.Normal)
            End Try


        Else
            ' No lines survived the cleaning, so nothing is written or uploaded.
            My.Application.Dispatcher.Invoke(Sub()
                                                  isFileUploading = False
                                              End Sub, DispatcherPriority.Normal)
        End If

        ' Clean up by deleting the temp file
        Try
            ' The raw download is removed whether or not cleaning and writing succeeded.
            If IO.File.Exists(DestinationFile & ".tmp") Then
                Kill(DestinationFile & ".tmp")
            End If
        Catch ex As Exception

        End Try

        ' If FSLS - File exists - try to upload to webserver
        If IO.File.Exists(DestinationFile & ".log") Then
            ' UploadFSLSFile is Async Sub, so it returns at its first Await. The flag is cleared
            ' here before the upload ends, and UploadFSLSFile clears it again when done.
            My.Application.Dispatcher.Invoke(Sub()
                                                  UploadFSLSFile(DestinationFile & ".log")
                                                  isFileUploading = False
                                              End Sub, DispatcherPriority.Normal)
        End If
    End Sub
#End Region
#Region "Elite Time setter"
    Private Sub ReaderSetTimeconnectElite()
        ' Started by Connect for Elite readers. The thread blocks on its socket, so it must not
        ' run on the UI thread.
        threadEliteTimeControl = New Threading.Thread(AddressOf threadprocEliteTimeControl)
        threadEliteTimeControl.Start()
    End Sub
    ''' <summary>
    ''' Reference to the Elite thread. SyncReaderTime checks it, and Disconnect sets it to Nothing.
    ''' </summary>
    Dim threadEliteTimeControl As System.Threading.Thread

    Private Sub threadprocEliteTimeControl()
        ' The first exchange is always a plain date query.
        ReaderSetReaderCommand = "getdate"
        Try
            ReaderSetClient = New TcpClient
            ' This is a blocking connect on the thread. If it fails, the write and read below
            ' throw and are logged, and the loop ends at once because Connected is False.
            ReaderSetClient.Connect(ReaderIP, 9999)
            ReaderSetNetworkStream = ReaderSetClient.GetStream()
            ReaderSetReader = New StreamReader(ReaderSetNetworkStream)
            ReaderSetWriter = New StreamWriter(ReaderSetNetworkStream)
            ReaderSetWriter.AutoFlush = True
        Catch ex As Exception
            MyParent.LogIt("Unable to connect to datetime controlport of reader " & ReaderName, ex.Message)
        End Try

        Try
            ' Sending Date control message
            ReaderSetWriter.WriteLine(ReaderSetReaderCommand)
        Catch ex As Exception
            MyParent.LogIt("Error sending datetime command to " & ReaderName, ex.Message)
        End Try
        Try
            ' The reply to the first query is read and discarded.
            ReaderSetReader.ReadLine()
        Catch ex As Exception
            MyParent.LogIt("Error receiving dateTime control message from " & ReaderName, ex.Message)

        End Try

        ' Runs until Disconnect closes the socket or another exchange replaces it with a client
        ' that is not connected.
        While ReaderSetClient.Connected
            Threading.Thread.Sleep(5000) 'Throtle it down by waiting a few seconds.
            ' Only one command is sent per cycle, with set-time before clear-history before the
            ' plain query, so a pending request waits at most one five-second sleep.
            If EliteSetTime Then
                Dim d As Date = Now.AddSeconds(1)
                ' Time is one second ahead of local time to allow for the round trip. The command
                ' is year minus 2000, two-digit month, day and hour, then ":mm:ss"; for example,
                ' local 14:05:09 is sent with hour 14 and ":05:10".
                ReaderSetReaderCommand = "setdate." & d.Year - 2000 & Make2(d.Month) & Make2(d.Day) & Make2(d.Hour) & ":" & Make2(d.Minute) & ":" & Make2(d.Second)

            ElseIf EliteSetClear Then
                ReaderSetReaderCommand = "clear_history"
            Else
                ReaderSetReaderCommand = "getdate"
            End If

            ' Rechecked before each use because Disconnect or the one-shot exchange can replace
            ' the client while the thread sleeps.
            If Not ReaderSetClient Is Nothing Then
                If ReaderSetClient.Connected Then
                    Try
                        ' Sending Date control message
                        ReaderSetWriter.WriteLine(ReaderSetReaderCommand)
                    Catch ex As Exception
                        MyParent.LogIt("Error sending control command to " & ReaderName, ex.Message)
                    End Try
                End If
            End If
            If Not ReaderSetClient Is Nothing Then
                If ReaderSetClient.Connected Then
                    Try
                        Dim sResults As String = ""
                        ' Lines are read until one contains "date". If the stream closes, ReadLine
                        ' returns Nothing, Contains throws, and the error is logged.
                        Do
                            sResults = ReaderSetReader.ReadLine()
                        Loop Until sResults.Contains("date")
                        If Not Trim(sResults) = "" Then
                            ' A matching reply ends the clear request. It is not parsed as a date,
                            ' so it adds no drift sample.
                            If sResults.Contains("History cleared") Then
                                EliteSetClear = False
                                MyParent.LogIt("Reader history was cleared.", "")


                            Else


                                ' A reply containing "ab00" is not parsed and EliteSetTime stays
                                ' set, so the set-time is sent again on the next cycle.
                                If Not sResults.Contains("ab00") Then
                                    ParseTimeSetReturnString(sResults)
                                    EliteSetTime = False
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        MyParent.LogIt("Error receiving dateTime control message from " & ReaderName, ex.Message)
                    End Try
                End If
            End If
            ' Leaves the loop when another exchange has set the client to Nothing, since Connected
            ' cannot be read then.
            If ReaderSetClient Is Nothing Then Exit While
        End While
        Try
            ' Only the reference is dropped; the socket is closed by Disconnect.
            ReaderSetClient = Nothing
        Catch ex As Exception
            MyParent.LogIt("Unable to close socket to dateTime control from " & ReaderName, ex.Message)

        End Try

    End Sub
#End Region
#Region "Commands"
    Public Property DoConnect As DoConnectCommand
    Public Property DoDisconnect As DoDisconnectCommand
    Public Property DoSyncTime As DoSyncTimeCommand
    Public Property DoDownloadFSLS As DoDownloadFSLSCommand
    ''' <summary>
    ''' Called from both constructors so the commands exist before any view binds to them. Each
    ''' command gets this instance.
    ''' </summary>
    Private Sub WireupCommands()
        DoDownloadFSLS = New DoDownloadFSLSCommand(Me)
        DoConnect = New DoConnectCommand(Me)
        DoDisconnect = New DoDisconnectCommand(Me)
        DoSyncTime = New DoSyncTimeCommand(Me)
    End Sub

#End Region
#Region "Communication"
    Private Async Sub ReadTags()

        ' A closed TcpClient cannot connect again, so a fresh one is made for each new connection.
        If isConnected = False Then TAGclient = New TcpClient

        Try

            ' isConnected turns True only after the connect succeeds, and the loop below only runs
            ' if it did.
            Await TAGclient.ConnectAsync(ReaderIP, Port)
            isConnected = True
            TAGnetworkStream = TAGclient.GetStream()
            TAGreader = New StreamReader(TAGnetworkStream)
            MyParent.LogIt("Connected to " & ReaderIP.ToString, "")

        Catch ex As Exception
            MyParent.LogIt("Unable to connect to reader " & ReaderName, ex.Message)
            isConnected = False
        End Try


        ' Ends on Disconnect, on a read error or when the reader closes the stream.
        Do Until StopReading = True Or isConnected = False
            Dim sLine As String = ""
            Dim SkipTag As Boolean = False

            Try
                ' The read is awaited, so the loop does not block the thread it started on between
                ' lines.
                sLine = Await TAGreader.ReadLineAsync()
                ' Nothing means the reader closed the connection, which ends the loop.
                If sLine Is Nothing Then isConnected = False
            Catch ex As Exception
                If StopReading = False Then
                    MyParent.LogIt("Error in TAGreader.ReadLineAsync()", ex.Message)
                    isConnected = False
                End If
            End Try

            If Not Trim(sLine) = "" Then
                ' FS mode drops lines containing "LS", and LS mode drops lines containing "FS";
                ' FS_LS and All keep every line. The match is case sensitive.
                Select Case ReaderMode
                    Case ReaderModes.FS
                        If InStr(sLine, "LS") Then SkipTag = True Else SkipTag = False
                    Case ReaderModes.LS
                        If InStr(sLine, "FS") Then SkipTag = True Else SkipTag = False
                    Case Else
                        SkipTag = False
                End Select

                If Not SkipTag Then
                    ' The checkpoint is appended before the FS/LS text is removed, so a checkpoint
                    ' that contains "FS" or "LS" loses it too.
                    If Not ReaderCheckpoint = "" Then
                        sLine &= ";" & ReaderCheckpoint
                    End If
                    ' All "FS" and "LS" text is removed. For example, "0123 12:00:00.00 FS" with
                    ' checkpoint "CP1" becomes "0123 12:00:00.00 ;CP1".
                    sLine = Replace(sLine, "FS", "")
                    sLine = Replace(sLine, "LS", "")
                    SendTag(sLine)
                End If
            End If
        Loop


    End Sub
    ''' <summary>
    ''' One-shot exchange on port 9999: connect, send one command, read one reply, close. Each step
    ''' has its own Try, so a failure in any of them still reaches the last line and clears
    ''' ReaderSetIsBusy. The command sent is a setdate unless another one is given.
    ''' </summary>
    Private Async Sub ReaderSetTimeconnect(Optional ByVal sCommand As String = Nothing)
        ' One second ahead of local time, as in the Elite thread.
        Dim d As Date = Now.AddSeconds(1)
        ' If() uses sCommand unless it is Nothing. ClearReader passes "clear_history", and
        ' SyncReaderTime passes nothing, so it gets a setdate.
        ReaderSetReaderCommand = If(sCommand, "setdate." & d.Year - 2000 & Make2(d.Month) & Make2(d.Day) & Make2(d.Hour) & ":" & Make2(d.Minute) & ":" & Make2(d.Second))

        Try
            ReaderSetClient = New TcpClient
            ' A new client per exchange. Assigning it to the shared field makes a running Elite
            ' loop use this socket from now on.
            Await ReaderSetClient.ConnectAsync(ReaderIP, 9999)


            ReaderSetNetworkStream = ReaderSetClient.GetStream()
            ReaderSetReader = New StreamReader(ReaderSetNetworkStream)
            ReaderSetWriter = New StreamWriter(ReaderSetNetworkStream)
            ReaderSetWriter.AutoFlush = True
        Catch ex As Exception
            MyParent.LogIt("Unable to connect to datetime controlport of reader " & ReaderName, ex.Message)
        End Try

        Try
            ' Errors are logged only while StopReading is False, so a Disconnect during the
            ' exchange stays quiet.
            Await ReaderSetWriter.WriteLineAsync(ReaderSetReaderCommand)
        Catch ex As Exception
            If StopReading = False Then
                MyParent.LogIt("Error sending datetime command to " & ReaderName, ex.Message)
            End If
        End Try

        Try
            ' The reply is awaited only to finish the exchange. Its text is not parsed, so Octal
            ' drift comes from the control port lines.
            Await ReaderSetReader.ReadLineAsync()
        Catch ex As Exception
            If StopReading = False Then
                MyParent.LogIt("Error receiving dateTime control message from " & ReaderName, ex.Message)
            End If
        End Try
        Try
            ReaderSetClient.Close()
            ReaderSetClient = Nothing
        Catch ex As Exception
            MyParent.LogIt("Unable to close socket to dateTime control from " & ReaderName, ex.Message)
        End Try
        ' Cleared on the dispatcher because the busy flag is bound to the UI, and this line is
        ' reached after any failure above.
        My.Application.Dispatcher.Invoke(Sub() ReaderSetIsBusy = False, DispatcherPriority.Normal)

    End Sub
    ''' <summary>
    ''' Sends the cleaned file to the file service; called on the dispatcher by evt_DownloadFSLS.
    ''' </summary>
    Private Async Sub UploadFSLSFile(sFile As String)
        'C:\Temp\Logfiles\CP1_FSLS.log'
        If IO.File.Exists(sFile) Then
            Try
                Dim client As New wsFiles.ValteVoFileServiceClient
                ' The endpoint address comes from settings and must be applied before the first
                ' call.
                MyParent.Settings.SetServiceAddress(client.Endpoint)
                Using m As IO.Stream = File.OpenRead(sFile)
                    Dim lenght As Long = m.Length
                    ' The length is sent with the open stream and the web token; Using disposes
                    ' the stream after the upload, whether it succeeds or throws.
                    Await client.UploadFileAsync(sFile, lenght, MyParent.Settings.WebToken, m)
                    client.Close()
                    client = Nothing
                    MyParent.LogIt("Uploaded FS/LS file for " & ReaderName, "File name:" & vbTab & IO.Path.GetFileName(sFile) & vbCrLf & "File size:" & vbTab & vbTab & lenght & " bytes.")
                End Using
            Catch ex As Exception
                MyParent.LogIt("unable to upload FS/LS file for reader " & ReaderName, ex.Message)
            End Try
        End If
        ' Cleared whether the upload succeeded, failed or the file was missing.
        isFileUploading = False

    End Sub
    ''' <summary>
    ''' Octal control port 9997. Each received line is parsed on its own. A failing line is logged,
    ''' and reading continues while the socket stays connected, the reader has not closed it and
    ''' StopReading is False.
    ''' </summary>
    Private Async Sub ReaderControlPortConnect()

        Try
            ' A new client each time, because a closed TcpClient cannot connect again.
            ControlClient = New TcpClient
            Await ControlClient.ConnectAsync(ReaderIP, 9997)


            ControlNetworkStream = ControlClient.GetStream()
            ControlReader = New StreamReader(ControlNetworkStream)
        Catch ex As Exception
            MyParent.LogIt("Unable to connect to reader controlport of reader " & ReaderName, ex.Message)
        End Try

        ' After a failed connect, the client is not connected, so the loop below does not start.
        If ControlClient Is Nothing Then Exit Sub

        Try


            ' Checked before each read, so Disconnect or a closed socket ends the loop after the
            ' current line.
            Do While Not StopReading And ControlClient.Connected
                Dim sLine As String

                Try

                    sLine = Await ControlReader.ReadLineAsync()
                    If sLine Is Nothing Then Exit Do
                    ' Each line is parsed before the next read starts, so properties and chart
                    ' points change in the order the lines arrived.
                    ParseIncommingControlPortMessage(sLine)
                Catch ex As Exception
                    MyParent.LogIt("Error receiving control message from " & ReaderName, ex.Message)
                End Try

            Loop
        Catch ex As Exception
            MyParent.LogIt("Error receiving control message from " & ReaderName & " (ControlCient is Nul", ex.Message)
        End Try


    End Sub
#End Region
#Region "Constructor and Overloads"
    ''' <summary>
    ''' Bare reader with the defaults: name "New Reader", type Unknown and mode All; the address
    ''' must be set before Connect.
    ''' </summary>
    Public Sub New(ByVal DF As vmMainWindow)
        MyParent = DF
        WireupCommands()
        ' Value in milliseconds, applied to the initial client.
        TAGclient.ReceiveTimeout = 1000
    End Sub
    ''' <summary>
    ''' Builds a reader from a web-service record and a checkpoint. IPAddress.Parse throws if the
    ''' address text is not valid.
    ''' </summary>
    Public Sub New(ByVal DF As vmMainWindow, ByVal csWeb As wsMain.mReaderObject, ByVal Checkpoint As String)
        MyParent = DF
        WireupCommands()
        ReaderName = csWeb.ReaderName
        ReaderIP = System.Net.IPAddress.Parse(csWeb.ReaderIP)
        ReaderCheckpoint = Checkpoint
        ' Same type and mode mapping as UpdateReader: any other type text gives Elite, and any
        ' other mode text gives All.
        Select Case csWeb.ReaderType
            Case "Octal"
                ReaderType = ReaderTypes.Octal
            Case "Lite"
                ReaderType = ReaderTypes.Lite
            Case Else
                ReaderType = ReaderTypes.Elite
        End Select
        Select Case csWeb.ReaderMode
            Case "FS"
                ReaderMode = ReaderModes.FS
            Case "LS"
                ReaderMode = ReaderModes.LS
            Case "FS_LS"
                ReaderMode = ReaderModes.FS_LS
            Case Else
                ReaderMode = ReaderModes.All
        End Select

    End Sub
#End Region
End Class
