Imports System.ServiceModel
Imports System.Threading.Tasks

Namespace wsMain
    ''' <summary>
    ''' The web service's contract that IiPicoWizRemoteWebServiceClient forwards to.
    ''' </summary>
    <ServiceContract(ConfigurationName:="wsMain.IiPicoWizRemoteWebService")>
    Public Interface IiPicoWizRemoteWebService
        ''' <summary>
        ''' Ping takes no token, so it can be called before Login.
        ''' </summary>
        <OperationContract()> Function Ping() As String
        <OperationContract()> Function PingAsync() As Task(Of String)
        ''' <summary>
        ''' Login and Ping are the only operations without a WebToken. Every later call passes the
        ''' token as its first argument.
        ''' </summary>
        <OperationContract()> Function Login(ByVal Licence As String, ByVal StationID As String, ByVal StationName As String) As ConfigurationObject
        <OperationContract()> Function LoginAsync(ByVal Licence As String, ByVal StationID As String, ByVal StationName As String) As Task(Of ConfigurationObject)
        ''' <summary>
        ''' LogOff returns nothing, so the caller learns of a failure only through an exception.
        ''' </summary>
        <OperationContract()> Sub LogOff(ByVal WebToken As String)
        <OperationContract()> Function LogOffAsync(ByVal WebToken As String) As Task
        ''' <summary>
        ''' The tags go as one array per call, and the whole batch gets a single Boolean result.
        ''' </summary>
        <OperationContract()> Function WriteData(ByVal WebToken As String, ByVal Tags() As mBaseTag) As Boolean
        <OperationContract()> Function WriteDataAsync(ByVal WebToken As String, ByVal Tags() As mBaseTag) As Task(Of Boolean)
        ''' <summary>
        ''' The station state goes up with each keep-alive, and a response object comes back.
        ''' </summary>
        <OperationContract()> Function KeepAlive(ByVal WebToken As String, ByVal StateData As mKeepAliveData) As mKeepAliveResonseObject
        <OperationContract()> Function KeepAliveAsync(ByVal WebToken As String, ByVal StateData As mKeepAliveData) As Task(Of mKeepAliveResonseObject)
        ''' <summary>
        ''' EventID selects the event, and the result is an array of station objects.
        ''' </summary>
        <OperationContract()> Function GetStationStateData(ByVal WebToken As String, ByVal EventID As Integer) As mStationObject()
        <OperationContract()> Function GetStationStateDataAsync(ByVal WebToken As String, ByVal EventID As Integer) As Task(Of mStationObject())
        ''' <summary>
        ''' The command, its target and its payload all travel as plain strings to the station named
        ''' by StationID. The Boolean is the only result.
        ''' </summary>
        <OperationContract()> Function GiveCommand(ByVal WebToken As String, ByVal EventID As Integer, ByVal StationID As String, ByVal sCommand As String, ByVal sTarget As String, ByVal sPayload As String) As Boolean
        <OperationContract()> Function GiveCommandAsync(ByVal WebToken As String, ByVal EventID As Integer, ByVal StationID As String, ByVal sCommand As String, ByVal sTarget As String, ByVal sPayload As String) As Task(Of Boolean)
    End Interface
End Namespace
