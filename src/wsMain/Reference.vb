Option Strict On
Option Explicit On


Namespace wsMain
    
    ''' <summary>
    ''' Configuration payload holding an event name, an array of checkpoints and a web token. The
    ''' contract Name and Namespace must match the service's for these members to deserialize.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="ConfigurationObject", [Namespace]:="http://schemas.datacontract.org/2004/07/iPicoWiz_Remote_Service_V2"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Public Class ConfigurationObject
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Keeps members the service sent that this class does not declare, so they survive a read,
        ''' modify and send round trip. It is excluded from Serializable-style serialization.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets the Serializable path accept data that lacks this field.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EventNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RemoteConfigurationField() As mCheckpointObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private WebTokenField As String
        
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
        Public Property EventName() As String
            Get
                Return Me.EventNameField
            End Get
            Set
                ' A change is judged by reference, not by content. Assigning a different string
                ' instance with equal text still raises PropertyChanged, while reassigning the
                ' same instance does not.
                If (Object.ReferenceEquals(Me.EventNameField, value) <> true) Then
                    Me.EventNameField = value
                    Me.RaisePropertyChanged("EventName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RemoteConfiguration() As mCheckpointObject()
            Get
                Return Me.RemoteConfigurationField
            End Get
            Set
                ' Changing elements inside the current array and then assigning that same array
                ' raises nothing; only a new array instance does.
                If (Object.ReferenceEquals(Me.RemoteConfigurationField, value) <> true) Then
                    Me.RemoteConfigurationField = value
                    Me.RaisePropertyChanged("RemoteConfiguration")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property WebToken() As String
            Get
                Return Me.WebTokenField
            End Get
            Set
                If (Object.ReferenceEquals(Me.WebTokenField, value) <> true) Then
                    Me.WebTokenField = value
                    Me.RaisePropertyChanged("WebToken")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised by each DataMember setter that sees a new reference; the ExtensionData setter
        ''' raises nothing.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' One checkpoint in ConfigurationObject.RemoteConfiguration: a name plus an array of
    ''' mReaderObject, using the same extension-data and notification scheme.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="mCheckpointObject", [Namespace]:="http://schemas.datacontract.org/2004/07/iPicoWiz_Remote_Service_V2"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Public Class mCheckpointObject
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private CheckpointNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ReadersField() As mReaderObject
        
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
        Public Property CheckpointName() As String
            Get
                Return Me.CheckpointNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.CheckpointNameField, value) <> true) Then
                    Me.CheckpointNameField = value
                    Me.RaisePropertyChanged("CheckpointName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Readers() As mReaderObject()
            Get
                Return Me.ReadersField
            End Get
            Set
                ' Uses the same reference test, so replacing one reader inside the current array
                ' goes unnoticed.
                If (Object.ReferenceEquals(Me.ReadersField, value) <> true) Then
                    Me.ReadersField = value
                    Me.RaisePropertyChanged("Readers")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Raised with the property's literal name, so renaming a property without updating the
        ''' string stops listeners from matching it.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
