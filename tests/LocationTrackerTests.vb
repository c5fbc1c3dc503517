Public Class LocationTrackerTests
    <Fact>
    Public Sub StableOnlyAfterMoreThanFiveIdenticalReadingsAndAChangeStartsAgain()
        Dim tracker As New LocationTracker()
        Dim handler As MethodInfo = GetType(LocationTracker).GetMethod("Watcher_PositionChanged", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim report = Sub(latitude As Double, times As Integer)
                         For i As Integer = 1 To times
                             handler.Invoke(tracker, New Object() {Nothing, New GeoPositionChangedEventArgs(Of GeoCoordinate)(New GeoPosition(Of GeoCoordinate)(New GeoCoordinate(latitude, 7)))})
                         Next
                     End Sub
        report(1, 6)
        Assert.False(tracker.HasStablePosition)
        report(1, 1)
        Assert.True(tracker.HasStablePosition)
        report(2, 6)
        Assert.False(tracker.HasStablePosition)
        report(2, 1)
        Assert.True(tracker.HasStablePosition)
        Assert.Equal(2.0, tracker.LastPosition.Position.Location.Latitude)
    End Sub
End Class
