Imports Remote_Client_V2
Imports Xunit

''' <summary>
''' These tests build checkpoints and readers from the web service's configuration records, update
''' them, and turn a reader back into a web record.
''' </summary>
Public Class ReaderConfigTests
    ''' <summary>
    ''' Type and mode are given as strings, as the web record carries them.
    ''' </summary>
    Private Shared Function WebReader(name As String, ip As String, type As String, mode As String) As wsMain.mReaderObject
        Return New wsMain.mReaderObject With {.ReaderName = name, .ReaderIP = ip, .ReaderType = type, .ReaderMode = mode}
    End Function

    ''' <summary>
    ''' ParamArray lets a test list readers inline. The array becomes the checkpoint's Readers.
    ''' </summary>
    Private Shared Function WebCheckpoint(name As String, ParamArray readers() As wsMain.mReaderObject) As wsMain.mCheckpointObject
        Return New wsMain.mCheckpointObject With {.CheckpointName = name, .Readers = readers}
    End Function

    <Fact>
    Public Sub CheckpointFromConfigHoldsItsReadersWithTypeModeAndPort()
        ' The parent view model is Nothing, so construction must not call into it.
        Dim C As New mCheckpointObject(Nothing, WebCheckpoint("Finish",
            WebReader("E", "10.0.0.1", "Elite", "FS"),
            WebReader("O", "10.0.0.2", "Octal", "All"),
            WebReader("L", "10.0.0.3", "Lite", "FS_LS"),
            WebReader("X", "10.0.0.4", "Unheard", "LS")))

        Assert.Equal("Finish", C.CheckpointName)
        Assert.Equal({"E", "O", "L", "X"}, C.Readers.Select(Function(R) R.ReaderName))
        Assert.All(C.Readers, Sub(R) Assert.Equal("Finish", R.ReaderCheckpoint))
        Assert.Equal("10.0.0.3", C.Readers(2).ReaderIP.ToString)
        ' The unrecognised type "Unheard" is expected to come out as Elite, not Unknown.
        Assert.Equal({ReaderTypes.Elite, ReaderTypes.Octal, ReaderTypes.Lite, ReaderTypes.Elite}, C.Readers.Select(Function(R) R.ReaderType))
        ' For these readers, FS and LS are expected to come out as All, while FS_LS is kept.
        Assert.Equal({ReaderModes.All, ReaderModes.All, ReaderModes.FS_LS, ReaderModes.All}, C.Readers.Select(Function(R) R.ReaderMode))
        ' In both tests the expected port is 10000 where the resulting mode is All and 10200 where
        ' it is not.
        Assert.Equal({10000, 10000, 10200, 10000}, C.Readers.Select(Function(R) R.Port))
    End Sub

    <Fact>
    Public Sub UpdateReadersKeepsUpdatesAddsAndRemovesByName()
        Dim C As New mCheckpointObject(Nothing, WebCheckpoint("Start",
            WebReader("A", "10.0.0.1", "Lite", "All"),
            WebReader("B", "10.0.0.2", "Lite", "All")))
        ' The reference to A is kept so the test can check that the update reuses the same object.
        Dim A As mReaderObject = C.Readers(0)

        C.UpdateReaders(WebCheckpoint("Start",
            WebReader("A", "10.0.0.1", "Octal", "LS"),
            WebReader("C", "10.0.0.3", "Lite", "FS")))

        ' B is missing from the new configuration, so it is removed, and the new reader C is
        ' appended after A.
        Assert.Equal({"A", "C"}, C.Readers.Select(Function(R) R.ReaderName))
        Assert.Same(A, C.Readers(0))
        Assert.Equal(ReaderTypes.Octal, A.ReaderType)
        Assert.Equal(ReaderModes.LS, A.ReaderMode)
        Assert.Equal(10200, A.Port)
        ' The new reader takes its checkpoint name from the existing checkpoint.
        Assert.Equal("Start", C.Readers(1).ReaderCheckpoint)
        Assert.Equal(ReaderModes.FS, C.Readers(1).ReaderMode)
    End Sub

    <Fact>
    Public Sub KeepAliveRecordCarriesTheReaderState()
        Dim C As New mCheckpointObject(Nothing, WebCheckpoint("CP", WebReader("R1", "10.0.0.9", "Lite", "FS")))

        Dim W As wsMain.mReaderObject = C.Readers(0).ToWebObject()

        Assert.Equal("R1", W.ReaderName)
        Assert.Equal("10.0.0.9", W.ReaderIP)
        Assert.Equal("Lite", W.ReaderType)
        Assert.Equal("FS", W.ReaderMode)
        ' A reader that has never connected is expected to report its connection state as the
        ' string "False".
        Assert.Equal("False", W.ReaderConnectionState)
    End Sub
End Class
