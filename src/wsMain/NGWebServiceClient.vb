' Defines the data shapes exchanged with a remote web service and a client proxy that calls its
' operations. The two data classes carry keep-alive replies and per-station state. Each property
' setter compares the old and new value and raises PropertyChanged only when they differ, so bound
' views refresh only on real changes. The proxy class forwards every operation unchanged to the
' WCF channel held by ClientBase, in a blocking form and a Task-returning form. Most operations
' take a WebToken string as their first argument.
Imports System.ServiceModel
Imports System.ComponentModel

Namespace wsMain
''' <summary>
''' Reply to a keep-alive call, carrying the commands queued for a station. The DataContract Name
''' and Namespace must match the service's XML element names exactly, or the DataContractSerializer
''' will not map the reply onto this class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="mKeepAliveResonseObject", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaWiz_Remote_Service_V2"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class mKeepAliveResonseObject
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    ''' <summary>
    ''' Holds any members in the incoming XML that this class does not declare, so they survive a
    ''' round trip back to the service. It is marked NonSerialized so that binary serialization of
    ''' the object leaves it out.
    ''' </summary>
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' OptionalField lets binary deserialization accept data without this member. When the reply
    ''' omits the commands, the field stays Nothing, so callers must test for Nothing before looping
    ''' over it.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private StationCommandsField() As mStationCommandObject
    
    ''' <summary>
    ''' Browsable(False) hides this plumbing property from designer property grids; the serializer
    ''' still reads and writes it through the interface.
    ''' </summary>
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property StationCommands() As mStationCommandObject()
        Get
            Return Me.StationCommandsField
        End Get
        Set
            ' ReferenceEquals makes the test an identity check on the array. Assigning a new array
            ' with the same contents raises the event. Editing elements of the existing array in
            ' place raises nothing.
            If (Object.ReferenceEquals(Me.StationCommandsField, value) <> true) Then
                Me.StationCommandsField = value
                Me.RaisePropertyChanged("StationCommands")
            End If
        End Set
    End Property
    
    ''' <summary>
    ''' Raised by every setter in this class after the backing field has been updated, so handlers
    ''' read the new value.
    ''' </summary>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so setters can call this without
    ''' checking for subscribers first.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' State of one station as the service reports it, including its event, licence, tag counters and
''' pending commands. Every member is optional, so any value missing from the XML keeps its default:
''' Nothing for strings and arrays, and 0 for numbers.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="mStationObject", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaWiz_Remote_Service_V2"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class mStationObject
    Inherits Object
    Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
    
    <System.NonSerializedAttribute()>  _
    Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
    
    ''' <summary>
    ''' Array of checkpoint records for this station. It is Nothing, not empty, when the service
    ''' sends none.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private CheckpointsField() As mCheckpointObject
    
    ''' <summary>
    ''' Integer defaulting to 0 when absent, so a 0 here cannot be told apart from a missing value.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private EventIDField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private EventNameField As String
    
    ''' <summary>
    ''' Array of Double values; the element count is whatever the service sent, possibly none or
    ''' Nothing.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private InternetPingsField() As Double
    
    ''' <summary>
    ''' Long values are kept exactly as received; this class does no conversion or unit handling on
    ''' them.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LastSeenField As Long
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LicenceField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LicenceIDField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private LogField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private StationCommandsField() As mStationCommandObject
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private StationGUIDField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private StationIDField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private StationNameField As String
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private StationTimeField As Long
    
    ''' <summary>
    ''' The three tag counters below are independent integers; nothing in this class keeps them
    ''' consistent with one another.
    ''' </summary>
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TagsReadField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TagsSendField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private TagsSendingField As Integer
    
    <System.Runtime.Serialization.OptionalFieldAttribute()>  _
    Private WebKeyField As String
    
    <Global.System.ComponentModel.BrowsableAttribute(false)>  _
    Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
        Get
            Return Me.extensionDataField
        End Get
        Set
            Me.extensionDataField = value
        End Set
    End Property
    
    ''' <summary>
    ''' The DataMember attributes on the properties, not on the fields, decide what is serialized.
    ''' The member name on the wire is the property name, so renaming a property changes the
    ''' contract.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Checkpoints() As mCheckpointObject()
        Get
            Return Me.CheckpointsField
        End Get
        Set
            ' Array properties use an identity comparison. Replacing Checkpoints with a freshly
            ' deserialized array always raises the event, even when the contents match.
            If (Object.ReferenceEquals(Me.CheckpointsField, value) <> true) Then
                Me.CheckpointsField = value
                Me.RaisePropertyChanged("Checkpoints")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property EventID() As Integer
        Get
            Return Me.EventIDField
        End Get
        Set
            ' For value types Equals compares the values. Setting EventID from 5 to 5 raises
            ' nothing. Setting it from 5 to 6 stores 6 and raises "EventID".
            If (Me.EventIDField.Equals(value) <> true) Then
                Me.EventIDField = value
                Me.RaisePropertyChanged("EventID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property EventName() As String
        Get
            Return Me.EventNameField
        End Get
        Set
            ' Strings are also compared by reference here. Two strings with equal text but built
            ' separately, for example one read from a reply and one concatenated at runtime, count
            ' as different and raise the event.
            If (Object.ReferenceEquals(Me.EventNameField, value) <> true) Then
                Me.EventNameField = value
                ' The literal must spell the property name exactly. Bindings match on this text,
                ' so renaming the property without updating the string silently stops updates.
                Me.RaisePropertyChanged("EventName")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property InternetPings() As Double()
        Get
            Return Me.InternetPingsField
        End Get
        Set
            If (Object.ReferenceEquals(Me.InternetPingsField, value) <> true) Then
                Me.InternetPingsField = value
                Me.RaisePropertyChanged("InternetPings")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property LastSeen() As Long
        Get
            Return Me.LastSeenField
        End Get
        Set
            If (Me.LastSeenField.Equals(value) <> true) Then
                Me.LastSeenField = value
                Me.RaisePropertyChanged("LastSeen")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Licence() As String
        Get
            Return Me.LicenceField
        End Get
        Set
            If (Object.ReferenceEquals(Me.LicenceField, value) <> true) Then
                Me.LicenceField = value
                Me.RaisePropertyChanged("Licence")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property LicenceID() As Integer
        Get
            Return Me.LicenceIDField
        End Get
        Set
            If (Me.LicenceIDField.Equals(value) <> true) Then
                Me.LicenceIDField = value
                Me.RaisePropertyChanged("LicenceID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property Log() As String
        Get
            Return Me.LogField
        End Get
        Set
            If (Object.ReferenceEquals(Me.LogField, value) <> true) Then
                Me.LogField = value
                Me.RaisePropertyChanged("Log")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property StationCommands() As mStationCommandObject()
        Get
            Return Me.StationCommandsField
        End Get
        Set
            ' Shares its name and shape with the keep-alive reply's property, but the two classes
            ' keep separate arrays; copying one to the other assigns the same array reference.
            If (Object.ReferenceEquals(Me.StationCommandsField, value) <> true) Then
                Me.StationCommandsField = value
                Me.RaisePropertyChanged("StationCommands")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property StationGUID() As String
        Get
            Return Me.StationGUIDField
        End Get
        Set
            If (Object.ReferenceEquals(Me.StationGUIDField, value) <> true) Then
                Me.StationGUIDField = value
                Me.RaisePropertyChanged("StationGUID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property StationID() As Integer
        Get
            Return Me.StationIDField
        End Get
        Set
            If (Me.StationIDField.Equals(value) <> true) Then
                Me.StationIDField = value
                Me.RaisePropertyChanged("StationID")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property StationName() As String
        Get
            Return Me.StationNameField
        End Get
        Set
            If (Object.ReferenceEquals(Me.StationNameField, value) <> true) Then
                Me.StationNameField = value
                Me.RaisePropertyChanged("StationName")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property StationTime() As Long
        Get
            Return Me.StationTimeField
        End Get
        Set
            ' The Long value is compared by value like the other numeric properties, so repeated
            ' identical timestamps raise no event.
            If (Me.StationTimeField.Equals(value) <> true) Then
                Me.StationTimeField = value
                Me.RaisePropertyChanged("StationTime")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TagsRead() As Integer
        Get
            Return Me.TagsReadField
        End Get
        Set
            If (Me.TagsReadField.Equals(value) <> true) Then
                Me.TagsReadField = value
                Me.RaisePropertyChanged("TagsRead")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TagsSend() As Integer
        Get
            Return Me.TagsSendField
        End Get
        Set
            If (Me.TagsSendField.Equals(value) <> true) Then
                Me.TagsSendField = value
                Me.RaisePropertyChanged("TagsSend")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property TagsSending() As Integer
        Get
            Return Me.TagsSendingField
        End Get
        Set
            If (Me.TagsSendingField.Equals(value) <> true) Then
                Me.TagsSendingField = value
                Me.RaisePropertyChanged("TagsSending")
            End If
        End Set
    End Property
    
    <System.Runtime.Serialization.DataMemberAttribute()>  _
    Public Property WebKey() As String
        Get
            Return Me.WebKeyField
        End Get
        Set
            ' A write of Nothing over an existing value counts as a change and raises the event. A
            ' write of Nothing over Nothing does not.
            If (Object.ReferenceEquals(Me.WebKeyField, value) <> true) Then
                Me.WebKeyField = value
                Me.RaisePropertyChanged("WebKey")
            End If
        End Set
    End Property
    
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    
    ''' <summary>
    ''' Protected, so only this class and subclasses raise the event. Every setter routes through
    ''' here with its own property name.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class


''' <summary>
''' Proxy for the remote service contract. Each method hands its arguments unchanged to ClientBase's
''' Channel and returns the channel's result, so faults and communication errors from the service
''' arrive as exceptions at the caller. ClientBase opens the channel on the first call if it was not
''' opened before. The client should be closed, or aborted after a fault, when done.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
Public Class IiPicoWizRemoteWebServiceClient
    Inherits System.ServiceModel.ClientBase(Of Remote_Client_V2.wsMain.IiPicoWizRemoteWebService)
    Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService
    
    ''' <summary>
    ''' Uses the single client endpoint for this contract found in the application configuration.
    ''' ClientBase throws if the configuration holds none, or more than one, for the contract.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Picks a named endpoint element from configuration, for when several endpoints target the
    ''' same contract.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub
    
    ''' <summary>
    ''' Takes binding and behaviour from the named configuration endpoint but sends to the given
    ''' address string instead of the configured one.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Builds the client entirely in code, so no configuration file entry is needed for this
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Blocking round trip with no arguments that returns the service's string reply. It fails with
    ''' an exception when the service cannot be reached.
    ''' </summary>
    Public Function Ping() As String Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.Ping
        Return MyBase.Channel.Ping
    End Function
    
    ''' <summary>
    ''' Returns at once; any fault or timeout surfaces when the Task is awaited or its Result is
    ''' read, not here.
    ''' </summary>
    Public Function PingAsync() As System.Threading.Tasks.Task(Of String) Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.PingAsync
        Return MyBase.Channel.PingAsync
    End Function
    
    ''' <summary>
    ''' Sends the three strings in this order and returns the ConfigurationObject the service
    ''' builds. StationID is a String here, while the station data classes hold an Integer
    ''' StationID.
    ''' </summary>
    Public Function Login(ByVal Licence As String, ByVal StationID As String, ByVal StationName As String) As ConfigurationObject Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.Login
        Return MyBase.Channel.Login(Licence, StationID, StationName)
    End Function
    
    Public Function LoginAsync(ByVal Licence As String, ByVal StationID As String, ByVal StationName As String) As System.Threading.Tasks.Task(Of ConfigurationObject) Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.LoginAsync
        Return MyBase.Channel.LoginAsync(Licence, StationID, StationName)
    End Function
    
    ''' <summary>
    ''' No result comes back; success is only the absence of an exception.
    ''' </summary>
    Public Sub LogOff(ByVal WebToken As String) Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.LogOff
        MyBase.Channel.LogOff(WebToken)
    End Sub
    
    Public Function LogOffAsync(ByVal WebToken As String) As System.Threading.Tasks.Task Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.LogOffAsync
        Return MyBase.Channel.LogOffAsync(WebToken)
    End Function
    
    ''' <summary>
    ''' Sends the tag array and returns the service's Boolean. The array is serialized as given, so
    ''' a Nothing or empty array goes to the service unchecked.
    ''' </summary>
    Public Function WriteData(ByVal WebToken As String, ByVal Tags() As Remote_Client_V2.wsMain.mBaseTag) As Boolean Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.WriteData
        Return MyBase.Channel.WriteData(WebToken, Tags)
    End Function
    
    Public Function WriteDataAsync(ByVal WebToken As String, ByVal Tags() As Remote_Client_V2.wsMain.mBaseTag) As System.Threading.Tasks.Task(Of Boolean) Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.WriteDataAsync
        Return MyBase.Channel.WriteDataAsync(WebToken, Tags)
    End Function
    
    ''' <summary>
    ''' Sends station state and receives a reply whose StationCommands may be Nothing when nothing
    ''' is queued.
    ''' </summary>
    Public Function KeepAlive(ByVal WebToken As String, ByVal StateData As Remote_Client_V2.wsMain.mKeepAliveData) As Remote_Client_V2.wsMain.mKeepAliveResonseObject Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.KeepAlive
        Return MyBase.Channel.KeepAlive(WebToken, StateData)
    End Function
    
    Public Function KeepAliveAsync(ByVal WebToken As String, ByVal StateData As Remote_Client_V2.wsMain.mKeepAliveData) As System.Threading.Tasks.Task(Of Remote_Client_V2.wsMain.mKeepAliveResonseObject) Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.KeepAliveAsync
        Return MyBase.Channel.KeepAliveAsync(WebToken, StateData)
    End Function
    
    ''' <summary>
    ''' Returns an array of station objects for the given EventID. Each element carries its own
    ''' EventID field, which the service fills.
    ''' </summary>
    Public Function GetStationStateData(ByVal WebToken As String, ByVal EventID As Integer) As Remote_Client_V2.wsMain.mStationObject() Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.GetStationStateData
        Return MyBase.Channel.GetStationStateData(WebToken, EventID)
    End Function
    
    Public Function GetStationStateDataAsync(ByVal WebToken As String, ByVal EventID As Integer) As System.Threading.Tasks.Task(Of Remote_Client_V2.wsMain.mStationObject()) Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.GetStationStateDataAsync
        Return MyBase.Channel.GetStationStateDataAsync(WebToken, EventID)
    End Function
    
    ''' <summary>
    ''' Arguments are positional strings passed straight through; swapping sCommand, sTarget or
    ''' sPayload would compile but send the wrong values. The Boolean is whatever the service
    ''' returns.
    ''' </summary>
    Public Function GiveCommand(ByVal WebToken As String, ByVal EventID As Integer, ByVal StationID As String, ByVal sCommand As String, ByVal sTarget As String, ByVal sPayload As String) As Boolean Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.GiveCommand
        Return MyBase.Channel.GiveCommand(WebToken, EventID, StationID, sCommand, sTarget, sPayload)
    End Function
    
    ''' <summary>
    ''' Same arguments as GiveCommand; the Boolean arrives through the Task once the reply is
    ''' received.
    ''' </summary>
    Public Function GiveCommandAsync(ByVal WebToken As String, ByVal EventID As Integer, ByVal StationID As String, ByVal sCommand As String, ByVal sTarget As String, ByVal sPayload As String) As System.Threading.Tasks.Task(Of Boolean) Implements Remote_Client_V2.wsMain.IiPicoWizRemoteWebService.GiveCommandAsync
        Return MyBase.Channel.GiveCommandAsync(WebToken, EventID, StationID, sCommand, sTarget, sPayload)
    End Function
End Class
End Namespace
