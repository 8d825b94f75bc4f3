' These classes are serializable data contracts exchanged with a remote service. mKeepAliveData is
' the largest message: it carries ping timings, counters, a log string, an array of mReaderObject
' status records and one mKeyObject, which in turn carries an array of mStationCommandObject
' entries; mBaseTag is a separate tag-and-checkpoint pair. Every class uses the same pattern:
' private backing fields, public properties marked as data members, setters that store a value and
' raise PropertyChanged only when an equality test reports a difference, and an ExtensionData
' slot. Notifications never bubble up, so a change inside a nested reader or command object is
' reported only by that object.
Namespace wsMain
    
    ''' <summary>
    ''' The wire format uses the Name and Namespace in this attribute, not the .NET class name.
    ''' Renaming the class leaves the contract intact, but editing either value stops it matching
    ''' the peer that uses the same pair. DebuggerStepThrough makes the debugger step over these
    ''' accessors, so only a breakpoint placed inside them stops there.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="mReaderObject", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaWiz_Remote_Ser"& _ 
        "vice_V2"),  _
     System.SerializableAttribute()>  _
    Public Class mReaderObject
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds members that the serializer found in incoming data but this contract does not
        ''' declare, so writing the same object back out emits them again. NonSerialized excludes it
        ''' from the formatter-based Serializable path, so copies made that way lose those unknown
        ''' members.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets the Serializable path read a stream that lacks this field, and the
        ''' same applies to every backing field below. A missing field keeps its default: Nothing
        ''' for arrays and strings, 0 for numbers, False for Boolean.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ListOfPingField() As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderBatteryCurrentField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderBatteryVoltageField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderChannelAVoltageField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderChannelBVoltageField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderChargerConnectedField As Boolean
        
        ''' <summary>
        ''' Stored as free text. No setter in this class restricts which strings are accepted here
        ''' or in the other string fields.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderConnectionStateField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderDeltaBatteryVoltageField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderIPField As String
        
        ''' <summary>
        ''' A Long, compared with Long.Equals in its setter, so any difference of even one unit
        ''' counts as a change.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderLastTimeCheckField As Long
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderModeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderTagsReadField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderTimeDiffField As Double
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReaderTypeField As String
        
        ''' <summary>
        ''' Browsable(false) hides this slot from designer property grids. Unlike every data member,
        ''' its setter raises no PropertyChanged, so a binding to it never sees updates.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                ' The serializer assigns this while reading a payload that has undeclared members;
                ' application code normally leaves it alone so the round trip is preserved.
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' No data member sets Order or IsRequired. DataContractSerializer therefore writes members
        ''' in alphabetical order and accepts a payload that lacks any of them, leaving that backing
        ''' field at its default.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ListOfPing() As Double()
            Get
                Return Me.ListOfPingField
            End Get
            Set
                ' Arrays compare by reference. Editing elements of the stored array and assigning
                ' the same array again raises nothing, so a caller that changes the contents must
                ' assign a new array for listeners to hear about it. Assigning Nothing when the
                ' field is already Nothing also raises nothing.
                If (Object.ReferenceEquals(Me.ListOfPingField, value) <> true) Then
                    Me.ListOfPingField = value
                    ' The string must match the property name exactly, because bound listeners use
                    ' it to look up which property to re-read.
                    Me.RaisePropertyChanged("ListOfPing")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderBatteryCurrent() As Double
            Get
                Return Me.ReaderBatteryCurrentField
            End Get
            Set
                ' Double.Equals treats two NaN values as equal, so assigning NaN repeatedly
                ' notifies only the first time. It also treats 0.0 and -0.0 as equal, so assigning
                ' -0.0 over a stored 0.0 keeps 0.0 and raises nothing.
                If (Me.ReaderBatteryCurrentField.Equals(value) <> true) Then
                    Me.ReaderBatteryCurrentField = value
                    Me.RaisePropertyChanged("ReaderBatteryCurrent")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderBatteryVoltage() As Double
            Get
                Return Me.ReaderBatteryVoltageField
            End Get
            Set
                ' Example: with 12.5 stored, assigning 12.5 does nothing. Assigning 12.4 stores
                ' 12.4 and raises one "ReaderBatteryVoltage" notification. There is no tolerance,
                ' so a difference in the last bit of the double also counts.
                If (Me.ReaderBatteryVoltageField.Equals(value) <> true) Then
                    Me.ReaderBatteryVoltageField = value
                    Me.RaisePropertyChanged("ReaderBatteryVoltage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderChannelAVoltage() As Double
            Get
                Return Me.ReaderChannelAVoltageField
            End Get
            Set
                If (Me.ReaderChannelAVoltageField.Equals(value) <> true) Then
                    Me.ReaderChannelAVoltageField = value
                    Me.RaisePropertyChanged("ReaderChannelAVoltage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderChannelBVoltage() As Double
            Get
                Return Me.ReaderChannelBVoltageField
            End Get
            Set
                If (Me.ReaderChannelBVoltageField.Equals(value) <> true) Then
                    Me.ReaderChannelBVoltageField = value
                    Me.RaisePropertyChanged("ReaderChannelBVoltage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderChargerConnected() As Boolean
            Get
                Return Me.ReaderChargerConnectedField
            End Get
            Set
                ' Only a real flip, False to True or True to False, stores the value and notifies.
                If (Me.ReaderChargerConnectedField.Equals(value) <> true) Then
                    Me.ReaderChargerConnectedField = value
                    Me.RaisePropertyChanged("ReaderChargerConnected")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderConnectionState() As String
            Get
                Return Me.ReaderConnectionStateField
            End Get
            Set
                ' Strings compare by reference, not by text. A newly built string with the same
                ' characters as the stored one replaces it and raises the event, so listeners can
                ' receive a notification with no visible change; only the very same instance is
                ' skipped.
                If (Object.ReferenceEquals(Me.ReaderConnectionStateField, value) <> true) Then
                    Me.ReaderConnectionStateField = value
                    Me.RaisePropertyChanged("ReaderConnectionState")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderDeltaBatteryVoltage() As Double
            Get
                Return Me.ReaderDeltaBatteryVoltageField
            End Get
            Set
                ' Same exact Double comparison as the other voltage setters. Nothing here computes
                ' this value from ReaderBatteryVoltage; it is whatever the sender supplied.
                If (Me.ReaderDeltaBatteryVoltageField.Equals(value) <> true) Then
                    Me.ReaderDeltaBatteryVoltageField = value
                    Me.RaisePropertyChanged("ReaderDeltaBatteryVoltage")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderIP() As String
            Get
                Return Me.ReaderIPField
            End Get
            Set
                ' The address is kept as an unparsed string. Reference comparison means that
                ' re-reading the same text from a new source still fires "ReaderIP".
                If (Object.ReferenceEquals(Me.ReaderIPField, value) <> true) Then
                    Me.ReaderIPField = value
                    Me.RaisePropertyChanged("ReaderIP")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderLastTimeCheck() As Long
            Get
                Return Me.ReaderLastTimeCheckField
            End Get
            Set
                ' Long.Equals is an exact comparison, so the event fires whenever the number
                ' differs at all.
                If (Me.ReaderLastTimeCheckField.Equals(value) <> true) Then
                    Me.ReaderLastTimeCheckField = value
                    Me.RaisePropertyChanged("ReaderLastTimeCheck")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderMode() As String
            Get
                Return Me.ReaderModeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ReaderModeField, value) <> true) Then
                    Me.ReaderModeField = value
                    Me.RaisePropertyChanged("ReaderMode")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderName() As String
            Get
                Return Me.ReaderNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ReaderNameField, value) <> true) Then
                    Me.ReaderNameField = value
                    Me.RaisePropertyChanged("ReaderName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderTagsRead() As Integer
            Get
                Return Me.ReaderTagsReadField
            End Get
            Set
                ' Assigning the current count again raises nothing, so listeners only see real
                ' changes in the count. Nothing here keeps the count from going down or negative.
                If (Me.ReaderTagsReadField.Equals(value) <> true) Then
                    Me.ReaderTagsReadField = value
                    Me.RaisePropertyChanged("ReaderTagsRead")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderTimeDiff() As Double
            Get
                Return Me.ReaderTimeDiffField
            End Get
            Set
                ' Same exact Double comparison as above. NaN assigned twice notifies once, and
                ' -0.0 over 0.0 does not notify.
                If (Me.ReaderTimeDiffField.Equals(value) <> true) Then
                    Me.ReaderTimeDiffField = value
                    Me.RaisePropertyChanged("ReaderTimeDiff")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ReaderType() As String
            Get
                Return Me.ReaderTypeField
            End Get
            Set
                If (Object.ReferenceEquals(Me.ReaderTypeField, value) <> true) Then
                    Me.ReaderTypeField = value
                    Me.RaisePropertyChanged("ReaderType")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' In Visual Basic, RaiseEvent does nothing when no handler is attached, so setters work
        ''' without a subscriber, including while the serializer fills a new object. Handlers run
        ''' synchronously on the setter's thread before the setter returns.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Every setter in this class calls this only after storing the new value, so a handler
        ''' that reads the property sees the updated value. Each call allocates new event arguments.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' A two-string contract that pairs a tag value with a checkpoint. No other class in this
    ''' namespace refers to it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="mBaseTag", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaWiz_Remote_Ser"& _ 
        "vice_V2"),  _
     System.SerializableAttribute()>  _
    Public Class mBaseTag
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Same role as in the other classes: it keeps undeclared incoming members for
        ''' re-serialization and is left out of the Serializable path.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CheckpointField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TagField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                ' Like every ExtensionData setter here, it stores without notifying.
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Checkpoint() As String
            Get
                Return Me.CheckpointField
            End Get
            Set
                ' Reference comparison: assigning an equal-text string from a different instance
                ' raises "Checkpoint" again.
                If (Object.ReferenceEquals(Me.CheckpointField, value) <> true) Then
                    Me.CheckpointField = value
                    Me.RaisePropertyChanged("Checkpoint")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Tag() As String
            Get
                Return Me.TagField
            End Get
            Set
                ' Same rule as Checkpoint. A Nothing-to-Nothing assignment is skipped, while empty
                ' text replacing Nothing counts as a change because the references differ.
                If (Object.ReferenceEquals(Me.TagField, value) <> true) Then
                    Me.TagField = value
                    Me.RaisePropertyChanged("Tag")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Handlers are invoked in subscription order on the calling thread; an exception in a
            ' handler propagates out of the property setter.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' The message root in this namespace. It groups station-wide counters and timings with a key
    ''' object and per-reader records. Replacing KeyObject or Readers notifies here, but edits
    ''' inside them notify only on those nested objects.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="mKeepAliveData", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaWiz_Remote_Ser"& _ 
        "vice_V2"),  _
     System.SerializableAttribute()>  _
    Public Class mKeepAliveData
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' A plain array of doubles. It does not state how many entries it should hold or in what
        ''' unit.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private InternetPingsField() As Double
        
        ''' <summary>
        ''' A single nested contract. The default is Nothing when the payload omits it, so readers
        ''' of this property must handle a missing key object.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private KeyObjectField As mKeyObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LogField As String
        
        ''' <summary>
        ''' An array of reader records. It is Nothing when the payload omits it, and an empty array
        ''' when the sender sends none.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReadersField() As mReaderObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StationTimeField As Long
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TagsReadField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TagsSendField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private TagsSendingField As Integer
        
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
        Public Property InternetPings() As Double()
            Get
                Return Me.InternetPingsField
            End Get
            Set
                ' A caller that appends pings must build and assign a new array. Resizing or
                ' editing the stored one in place leaves listeners unaware.
                If (Object.ReferenceEquals(Me.InternetPingsField, value) <> true) Then
                    Me.InternetPingsField = value
                    Me.RaisePropertyChanged("InternetPings")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property KeyObject() As mKeyObject
            Get
                Return Me.KeyObjectField
            End Get
            Set
                ' Only a different mKeyObject instance raises "KeyObject". Setting, say,
                ' StationName on the existing instance raises "StationName" on that instance and
                ' nothing here, so a listener that wants nested updates must subscribe to the
                ' nested object itself.
                If (Object.ReferenceEquals(Me.KeyObjectField, value) <> true) Then
                    Me.KeyObjectField = value
                    Me.RaisePropertyChanged("KeyObject")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Log() As String
            Get
                Return Me.LogField
            End Get
            Set
                ' The log is a single string. Appending builds a new instance, which always
                ' differs by reference, so each append raises "Log".
                If (Object.ReferenceEquals(Me.LogField, value) <> true) Then
                    Me.LogField = value
                    Me.RaisePropertyChanged("Log")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Readers() As mReaderObject()
            Get
                Return Me.ReadersField
            End Get
            Set
                ' Swapping one element, as in Readers(0) = other, leaves the array reference
                ' unchanged and raises nothing. Assigning a new array raises "Readers" once,
                ' however many elements it holds.
                If (Object.ReferenceEquals(Me.ReadersField, value) <> true) Then
                    Me.ReadersField = value
                    Me.RaisePropertyChanged("Readers")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StationTime() As Long
            Get
                Return Me.StationTimeField
            End Get
            Set
                ' A Long compared exactly. This class does not relate it to the readers' own time
                ' fields.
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
                ' One of three independent counters. No setter checks one against another, so
                ' TagsSend may exceed TagsRead if the sender says so.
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
                ' Stores whatever count is supplied. Assigning the current value, as when a sender
                ' repeats an unchanged total, raises nothing.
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
                ' Same exact Integer check. Moving from 5 to 4 notifies just as 5 to 6 does,
                ' because only inequality matters.
                If (Me.TagsSendingField.Equals(value) <> true) Then
                    Me.TagsSendingField = value
                    Me.RaisePropertyChanged("TagsSending")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Shares this pattern with the other classes, but each class has its own event, so a
            ' subscription to this message does not cover its nested objects.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' The key object carried by mKeepAliveData. It holds identifiers, names, a last-seen time and
    ''' an array of station commands.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="mKeyObject", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaWiz_Remote_Ser"& _ 
        "vice_V2"),  _
     System.SerializableAttribute()>  _
    Public Class mKeyObject
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventNameField As String
        
        ''' <summary>
        ''' Held and sent as plain text. This class neither validates nor transforms it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private KeyField As String
        
        ''' <summary>
        ''' When absent from the payload, this keeps the Date default, the minimum date value,
        ''' rather than Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LastSeenField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LicIDField As Integer
        
        ''' <summary>
        ''' An array of nested command contracts. It is Nothing when the payload omits it, so
        ''' iteration must check for Nothing first.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StationCommandsField() As mStationCommandObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StationGUIDField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StationIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StationNameField As String
        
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
        Public Property EventID() As Integer
            Get
                Return Me.EventIDField
            End Get
            Set
                ' An exact Integer comparison, with 0 as the default when the payload omits the
                ' member.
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
                If (Object.ReferenceEquals(Me.EventNameField, value) <> true) Then
                    Me.EventNameField = value
                    Me.RaisePropertyChanged("EventName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Key() As String
            Get
                Return Me.KeyField
            End Get
            Set
                If (Object.ReferenceEquals(Me.KeyField, value) <> true) Then
                    Me.KeyField = value
                    Me.RaisePropertyChanged("Key")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LastSeen() As Date
            Get
                Return Me.LastSeenField
            End Get
            Set
                ' Date.Equals compares ticks only and ignores Kind. With 10:00 Local stored,
                ' assigning 10:00 Utc with the same ticks keeps the Local value and raises
                ' nothing, so the stored Kind can differ from the last value assigned.
                If (Me.LastSeenField.Equals(value) <> true) Then
                    Me.LastSeenField = value
                    Me.RaisePropertyChanged("LastSeen")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LicID() As Integer
            Get
                Return Me.LicIDField
            End Get
            Set
                ' Exact Integer comparison, as for EventID and StationID.
                If (Me.LicIDField.Equals(value) <> true) Then
                    Me.LicIDField = value
                    Me.RaisePropertyChanged("LicID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StationCommands() As mStationCommandObject()
            Get
                Return Me.StationCommandsField
            End Get
            Set
                ' Commands compare by array reference, so adding or removing one needs a new array
                ' for "StationCommands" to fire. Edits to a command's own fields fire only on that
                ' mStationCommandObject.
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
                ' Kept as a string rather than parsed, so any text, including an empty string, is
                ' accepted unchanged.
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
                ' Exact Integer comparison; the default is 0 when the payload omits the member.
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
                ' Reference comparison, as for every string member: a new instance with the same
                ' text still notifies.
                If (Object.ReferenceEquals(Me.StationNameField, value) <> true) Then
                    Me.StationNameField = value
                    Me.RaisePropertyChanged("StationName")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' A single station command made of three strings. This class applies no rules to them, so what
    ''' the type, target and payload mean is left to the code that reads them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="mStationCommandObject", [Namespace]:="http://schemas.datacontract.org/2004/07/pelviRiaWiz_R"& _ 
        "emote_Service_V2"),  _
     System.SerializableAttribute()>  _
    Public Class mStationCommandObject
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' No length or format limit is enforced; the value is stored and sent as given.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CommandPayloadField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CommandTargetField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CommandTypeField As String
        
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
        Public Property CommandPayload() As String
            Get
                Return Me.CommandPayloadField
            End Get
            Set
                ' Reference comparison, as for the other strings: a rebuilt payload string with
                ' the same text still raises "CommandPayload".
                If (Object.ReferenceEquals(Me.CommandPayloadField, value) <> true) Then
                    Me.CommandPayloadField = value
                    Me.RaisePropertyChanged("CommandPayload")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CommandTarget() As String
            Get
                Return Me.CommandTargetField
            End Get
            Set
                ' Nothing checks that the target refers to anything present in the same message.
                If (Object.ReferenceEquals(Me.CommandTargetField, value) <> true) Then
                    Me.CommandTargetField = value
                    Me.RaisePropertyChanged("CommandTarget")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property CommandType() As String
            Get
                Return Me.CommandTypeField
            End Get
            Set
                ' Free-text type; an unknown value is stored and sent unchanged.
                If (Object.ReferenceEquals(Me.CommandTypeField, value) <> true) Then
                    Me.CommandTypeField = value
                    Me.RaisePropertyChanged("CommandType")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Unlike the nested arrays that hold them, these objects report their own field
            ' changes through this event.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
