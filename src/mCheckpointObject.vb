Imports System.Collections.ObjectModel

''' <summary>
''' A checkpoint of the station with its readers, made from the web service's configuration.
''' </summary>
Public Class mCheckpointObject
    Inherits mBase

    Private MyParent As vmMainWindow
    Public isChecked As Boolean = False
    Public Property CheckpointName As String
    Public Property Readers As New ObservableCollection(Of mReaderObject)

    Public Sub New(ByVal DF As vmMainWindow, ByVal csWeb As wsMain.mCheckpointObject)
        MyParent = DF
        CheckpointName = csWeb.CheckpointName
        For Each R As wsMain.mReaderObject In csWeb.Readers
            Readers.Add(New mReaderObject(DF, R, CheckpointName))
        Next
    End Sub

    ''' <summary>
    ''' Readers are matched by name: a matching reader keeps its object and is updated, a new one
    ''' is added and one that is no longer in the configuration is removed.
    ''' </summary>
    Public Sub UpdateReaders(ByVal csWeb As wsMain.mCheckpointObject)
        For Each R As mReaderObject In Readers
            R.isChecked = False
        Next

        For Each R1 As wsMain.mReaderObject In csWeb.Readers
            Dim bFound As Boolean = False
            For Each R2 As mReaderObject In Readers
                If R2.ReaderName = R1.ReaderName Then
                    R2.UpdateReader(R1)
                    R2.isChecked = True
                    bFound = True
                    Exit For
                End If
            Next
            If bFound = False Then
                Dim tToAdd As New mReaderObject(MyParent, R1, CheckpointName)
                tToAdd.isChecked = True
                Readers.Add(tToAdd)
            End If
        Next

        ' Removed from the end, so the earlier indices stay valid
        For i As Integer = Readers.Count - 1 To 0 Step -1
            If Readers(i).isChecked = False Then Readers.RemoveAt(i)
        Next
    End Sub
End Class
