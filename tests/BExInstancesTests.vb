''' <summary>
''' Checks a pool of one instance: adding a session takes the free slot, lookups by index or session
''' find it, and releasing it frees the slot again, while unknown sessions or indexes give Nothing.
''' </summary>
Public Class BExInstancesTests

    <Fact>
    Public Sub ASessionTakesAFreeInstanceUntilItIsReleased()
        Dim lPool As New BExInstances(1)
        lPool.Add("S1")
        Assert.Equal(0, lPool.getFreeInstances())
        Assert.Equal("01", lPool.getState())
        Assert.Equal("S1", lPool.Item(0))
        Assert.NotNull(lPool.Item("S1"))
        Assert.Throws(Of InvalidOperationException)(Sub() lPool.Add("S2"))
        lPool.Release("S1")
        Assert.Equal(1, lPool.getFreeInstances())
        Assert.Equal("00", lPool.getState())
    End Sub

    <Fact>
    Public Sub AnUnknownSessionOrIndexGivesNothing()
        Dim lPool As New BExInstances(1)
        lPool.Add("S1")
        Assert.Null(lPool.Item("S2"))
        Assert.Null(lPool.Item(1))
        ' Releasing a session that holds no slot must not disturb the session that does.
        lPool.Release("S2")
        Assert.Equal("S1", lPool.Item(0))
    End Sub

End Class
