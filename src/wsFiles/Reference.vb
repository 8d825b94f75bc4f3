Option Strict On
Option Explicit On


Namespace wsFiles
    
    ''' <summary>
    ''' Request for a download. FileName and Webkey are wrapped in a single DownloadRequest element
    ''' and serialized as Order 0 and then Order 1.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="DownloadRequest", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class DownloadRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public FileName As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=1)>  _
        Public Webkey As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The expanded DownloadFile overloads of ValteVoFileServiceClient fill these same two
        ''' fields from their own arguments.
        ''' </summary>
        Public Sub New(ByVal FileName As String, ByVal Webkey As String)
            MyBase.New
            Me.FileName = FileName
            Me.Webkey = Webkey
        End Sub
    End Class
    
    ''' <summary>
    ''' Serves both as the download reply and as the upload request. The metadata travels in message
    ''' headers and the stream is the sole body member, as WCF requires for a Stream body.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="RemoteFileInfo", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class RemoteFileInfo
        
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public FileName As String
        
        ''' <summary>
        ''' Sent as its own header and not derived from FileByteStream, so it holds whatever value
        ''' the sender put there.
        ''' </summary>
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public Length As Long
        
        <System.ServiceModel.MessageHeaderAttribute(Namespace:="http://tempuri.org/")>  _
        Public Webkey As String
        
        ''' <summary>
        ''' Whoever ends up holding this stream owns it and should dispose it after reading.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://tempuri.org/", Order:=0)>  _
        Public FileByteStream As System.IO.Stream
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal FileName As String, ByVal Length As Long, ByVal Webkey As String, ByVal FileByteStream As System.IO.Stream)
            MyBase.New
            Me.FileName = FileName
            Me.Length = Length
            Me.Webkey = Webkey
            Me.FileByteStream = FileByteStream
        End Sub
    End Class
    
    ''' <summary>
    ''' An empty unwrapped reply: an upload returns no data, so the expanded UploadFile overload is
    ''' a Sub.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UploadFileResponse
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    ''' <summary>
    ''' Client for the file service, where every operation forwards to ClientBase's Channel. Its
    ''' Endpoint can be passed to mSettings.SetServiceAddress to redirect it before the channel is
    ''' opened.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ValteVoFileServiceClient
        Inherits System.ServiceModel.ClientBase(Of Remote_Client_V2.wsFiles.IValteVoFileService)
        Implements Remote_Client_V2.wsFiles.IValteVoFileService
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' These constructors select an endpoint by configuration name, optionally overriding its
        ''' address, or take a binding and an address directly.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DownloadFile(ByVal request As Remote_Client_V2.wsFiles.DownloadRequest) As Remote_Client_V2.wsFiles.RemoteFileInfo Implements Remote_Client_V2.wsFiles.IValteVoFileService.DownloadFile
            ' The message-contract form; the expanded overloads below build a DownloadRequest and
            ' reach this method through the interface cast.
            Return MyBase.Channel.DownloadFile(request)
        End Function
        
        ''' <summary>
        ''' Sends FileName and Webkey, then overwrites both ByRef arguments with the reply's header
        ''' values. It returns the body stream through FileByteStream and the reply's Length as the
        ''' result. A call made with "a.txt" therefore leaves FileName holding whatever name the
        ''' service put in the reply.
        ''' </summary>
        Public Function DownloadFile(ByRef FileName As String, ByRef Webkey As String, <System.Runtime.InteropServices.OutAttribute()> ByRef FileByteStream As System.IO.Stream) As Long
            Dim inValue As Remote_Client_V2.wsFiles.DownloadRequest = New Remote_Client_V2.wsFiles.DownloadRequest()
            inValue.FileName = FileName
            inValue.Webkey = Webkey
            ' Casting Me to the interface selects the message-contract overload, not this one.
            Dim retVal As Remote_Client_V2.wsFiles.RemoteFileInfo = CType(Me,Remote_Client_V2.wsFiles.IValteVoFileService).DownloadFile(inValue)
            FileName = retVal.FileName
            Webkey = retVal.Webkey
            FileByteStream = retVal.FileByteStream
            Return retVal.Length
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function DownloadFileAsync(ByVal request As Remote_Client_V2.wsFiles.DownloadRequest) As System.Threading.Tasks.Task(Of Remote_Client_V2.wsFiles.RemoteFileInfo) Implements Remote_Client_V2.wsFiles.IValteVoFileService.DownloadFileAsync
            Return MyBase.Channel.DownloadFileAsync(request)
        End Function
        
        ''' <summary>
        ''' Unlike the synchronous form, the task yields the whole RemoteFileInfo, so the caller
        ''' reads the name, length and stream from it.
        ''' </summary>
        Public Function DownloadFileAsync(ByVal FileName As String, ByVal Webkey As String) As System.Threading.Tasks.Task(Of Remote_Client_V2.wsFiles.RemoteFileInfo)
            Dim inValue As Remote_Client_V2.wsFiles.DownloadRequest = New Remote_Client_V2.wsFiles.DownloadRequest()
            inValue.FileName = FileName
            inValue.Webkey = Webkey
            Return CType(Me,Remote_Client_V2.wsFiles.IValteVoFileService).DownloadFileAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UploadFile(ByVal request As Remote_Client_V2.wsFiles.RemoteFileInfo) As Remote_Client_V2.wsFiles.UploadFileResponse Implements Remote_Client_V2.wsFiles.IValteVoFileService.UploadFile
            Return MyBase.Channel.UploadFile(request)
        End Function
        
        ''' <summary>
        ''' Packs the four arguments into a RemoteFileInfo and discards the empty response.
        ''' </summary>
        Public Sub UploadFile(ByVal FileName As String, ByVal Length As Long, ByVal Webkey As String, ByVal FileByteStream As System.IO.Stream)
            Dim inValue As Remote_Client_V2.wsFiles.RemoteFileInfo = New Remote_Client_V2.wsFiles.RemoteFileInfo()
            inValue.FileName = FileName
            inValue.Length = Length
            inValue.Webkey = Webkey
            inValue.FileByteStream = FileByteStream
            CType(Me,Remote_Client_V2.wsFiles.IValteVoFileService).UploadFile(inValue)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UploadFileAsync(ByVal request As Remote_Client_V2.wsFiles.RemoteFileInfo) As System.Threading.Tasks.Task(Of Remote_Client_V2.wsFiles.UploadFileResponse) Implements Remote_Client_V2.wsFiles.IValteVoFileService.UploadFileAsync
            Return MyBase.Channel.UploadFileAsync(request)
        End Function
        
        ''' <summary>
        ''' Packs the arguments the same way; the task completes with the empty UploadFileResponse.
        ''' </summary>
        Public Function UploadFileAsync(ByVal FileName As String, ByVal Length As Long, ByVal Webkey As String, ByVal FileByteStream As System.IO.Stream) As System.Threading.Tasks.Task(Of Remote_Client_V2.wsFiles.UploadFileResponse)
            Dim inValue As Remote_Client_V2.wsFiles.RemoteFileInfo = New Remote_Client_V2.wsFiles.RemoteFileInfo()
            inValue.FileName = FileName
            inValue.Length = Length
            inValue.Webkey = Webkey
            inValue.FileByteStream = FileByteStream
            Return CType(Me,Remote_Client_V2.wsFiles.IValteVoFileService).UploadFileAsync(inValue)
        End Function
        
        ''' <summary>
        ''' Uses plain parameters with no message contract: it sends the key and the station and
        ''' returns the names the service lists.
        ''' </summary>
        Public Function GetFileNames(ByVal Webkey As String, ByVal RemoteStation As String) As String() Implements Remote_Client_V2.wsFiles.IValteVoFileService.GetFileNames
            Return MyBase.Channel.GetFileNames(Webkey, RemoteStation)
        End Function
        
        Public Function GetFileNamesAsync(ByVal Webkey As String, ByVal RemoteStation As String) As System.Threading.Tasks.Task(Of String()) Implements Remote_Client_V2.wsFiles.IValteVoFileService.GetFileNamesAsync
            Return MyBase.Channel.GetFileNamesAsync(Webkey, RemoteStation)
        End Function
        
        ''' <summary>
        ''' Nothing comes back from this call, so a failure can only surface as an exception from
        ''' the channel.
        ''' </summary>
        Public Sub DeleteFile(ByVal Webkey As String, ByVal Filename As String) Implements Remote_Client_V2.wsFiles.IValteVoFileService.DeleteFile
            MyBase.Channel.DeleteFile(Webkey, Filename)
        End Sub
        
        Public Function DeleteFileAsync(ByVal Webkey As String, ByVal Filename As String) As System.Threading.Tasks.Task Implements Remote_Client_V2.wsFiles.IValteVoFileService.DeleteFileAsync
            Return MyBase.Channel.DeleteFileAsync(Webkey, Filename)
        End Function
    End Class
End Namespace
