Imports System.ServiceModel
Imports System.Threading.Tasks

Namespace wsFiles
    ''' <summary>
    ''' The file service's contract that ValteVoFileServiceClient forwards to.
    ''' </summary>
    <ServiceContract(ConfigurationName:="wsFiles.IValteVoFileService")>
    Public Interface IValteVoFileService
        ''' <summary>
        ''' Each operation appears twice: once synchronous, and once returning a Task under the same
        ''' name plus Async. WCF treats the pair as one service operation.
        ''' </summary>
        <OperationContract()> Function DownloadFile(ByVal request As DownloadRequest) As RemoteFileInfo
        <OperationContract()> Function DownloadFileAsync(ByVal request As DownloadRequest) As Task(Of RemoteFileInfo)
        ''' <summary>
        ''' An upload sends the same RemoteFileInfo type that a download returns.
        ''' </summary>
        <OperationContract()> Function UploadFile(ByVal request As RemoteFileInfo) As UploadFileResponse
        <OperationContract()> Function UploadFileAsync(ByVal request As RemoteFileInfo) As Task(Of UploadFileResponse)
        ''' <summary>
        ''' Every operation after the transfers takes the Webkey string as its first argument.
        ''' </summary>
        <OperationContract()> Function GetFileNames(ByVal Webkey As String, ByVal RemoteStation As String) As String()
        <OperationContract()> Function GetFileNamesAsync(ByVal Webkey As String, ByVal RemoteStation As String) As Task(Of String())
        ''' <summary>
        ''' Nothing comes back, so a failed delete shows only as an exception from the call.
        ''' </summary>
        <OperationContract()> Sub DeleteFile(ByVal Webkey As String, ByVal Filename As String)
        <OperationContract()> Function DeleteFileAsync(ByVal Webkey As String, ByVal Filename As String) As Task
    End Interface
End Namespace
