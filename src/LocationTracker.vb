''' <summary>
''' Wraps GeoCoordinateWatcher and reports a position as stable after more than five repeated
''' identical readings.
''' </summary>
Public NotInheritable Class LocationTracker
    Public HasWatcherStarted As Boolean
    Public HasStablePosition As Boolean
    Public LastPosition As System.Device.Location.GeoPositionChangedEventArgs(Of System.Device.Location.GeoCoordinate)
    Private WithEvents Watcher As System.Device.Location.GeoCoordinateWatcher

    Sub StartWatching()
        HasStablePosition = False
        LastPosition = Nothing
        Watcher = New System.Device.Location.GeoCoordinateWatcher
        AddHandler Watcher.PositionChanged, AddressOf Watcher_PositionChanged
        ' TryStart returns False if the watcher has not started within one second.
        HasWatcherStarted = Watcher.TryStart(False, TimeSpan.FromMilliseconds(1000))
    End Sub
    Sub StopWatching()
        ' StartWatching builds a new watcher each time, so removing the handler and disposing the
        ' watcher here keeps handlers and watchers from piling up.
        RemoveHandler Watcher.PositionChanged, AddressOf Watcher_PositionChanged
        Watcher.Stop()
        Watcher.Dispose()
    End Sub
    Private Sub Watcher_PositionChanged(ByVal sender As Object, ByVal e As System.Device.Location.GeoPositionChangedEventArgs(Of System.Device.Location.GeoCoordinate))

        ' Example: the sixth identical reading makes this counter 6, which is above 5, so the
        ' position counts as stable. Capping the counter at 6 stops it from growing. Any different
        ' reading resets it to 0 and the position is no longer stable.
        Static sameReadingCount As Integer = 0

        If LastPosition IsNot Nothing AndAlso LastPosition.Position.Location = e.Position.Location Then
            sameReadingCount += 1
            HasStablePosition = sameReadingCount > 5
            If HasStablePosition Then
                sameReadingCount = 6
            End If
        Else
            sameReadingCount = 0
            HasStablePosition = False
            LastPosition = e
        End If
    End Sub
End Class
