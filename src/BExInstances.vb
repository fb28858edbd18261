''' <summary>
''' The threadsave pool of spreadsheet sessions, by session id, with room for a fixed number.
''' </summary>
Public Class BExInstances
    Implements IEnumerable

    Private Const cIdle As String = "00"
    Private Const cBusy As String = "01"
    Private ReadOnly pMaxInstances As Integer
    Private ReadOnly pInstances As New List(Of BexExcelPrecDll)

    Public Sub New(ByVal iMaxInstances As Integer)
        pMaxInstances = iMaxInstances
    End Sub

    ''' <summary>
    ''' Takes a free instance for the session; throws when none is free.
    ''' </summary>
    Public Sub Add(ByVal iSessionId As String)
        SyncLock pInstances
            If pInstances.Count >= pMaxInstances Then
                Throw New InvalidOperationException("No free instance for session " & iSessionId & ".")
            End If
            pInstances.Add(New BexExcelPrecDll(iSessionId))
        End SyncLock
    End Sub

    ''' <summary>
    ''' The session's instance; Nothing when the session is not in the pool.
    ''' </summary>
    Public ReadOnly Property Item(ByVal iSessionId As String) As BexExcelPrecDll
        Get
            SyncLock pInstances
                Return pInstances.Find(Function(lInstance) String.Equals(lInstance.SessionId, iSessionId))
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' The session id at iIndex; Nothing past the last session.
    ''' </summary>
    Public ReadOnly Property Item(ByVal iIndex As Integer) As String
        Get
            SyncLock pInstances
                Return If(iIndex < pInstances.Count, pInstances(iIndex).SessionId, Nothing)
            End SyncLock
        End Get
    End Property

    Public Sub Release(ByVal iSessionId As String)
        SyncLock pInstances
            pInstances.RemoveAll(Function(lInstance) String.Equals(lInstance.SessionId, iSessionId))
        End SyncLock
    End Sub

    Public Function getFreeInstances() As Integer
        SyncLock pInstances
            Return pMaxInstances - pInstances.Count
        End SyncLock
    End Function

    ''' <summary>
    ''' "01" (busy) when no instance is free, else "00".
    ''' </summary>
    Public Function getState() As String
        Return If(getFreeInstances() > 0, cIdle, cBusy)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        SyncLock pInstances
            Return pInstances.ToArray().GetEnumerator()
        End SyncLock
    End Function
End Class
