Imports System.Runtime.Serialization
''' <summary>
''' A serializable command record in which only the three DataMember properties travel. The
''' three-argument constructor fills CommandType, CommandTarget and CommandPayload in that order.
''' </summary>
<DataContract> Public Class mStationCommandObject
    <DataMember> Public Property CommandType As String
    <DataMember> Public Property CommandTarget As String
    <DataMember> Public Property CommandPayload As String
    Public Sub New()

    End Sub
    Public Sub New(commType As String, commTarget As String, commPayload As String)
        CommandType = commType
        CommandTarget = commTarget
        CommandPayload = commPayload
    End Sub
End Class
