''' <summary>
''' Wraps GeoCoordinateWatcher and reports a position as stable after more than five repeated
''' identical readings.
''' </summary>
Public NotInheritable Class LocationTracker
    Public HasWatcherStarted As Boolean
    Public HasStablePosition As Boolean
    Public LastPosition As System.Device.Location.GeoPositionChangedEventArgs(Of System.Device.Location.GeoCoordinate) = Nothing
    Private WithEvents Watcher As System.Device.Location.GeoCoordinateWatcher

    Sub StartWatching()
        HasStablePosition = False
        LastPosition = Nothing
        Watcher = New System.Device.Location.GeoCoordinateWatcher
        AddHandler Watcher.PositionChanged, AddressOf pos_PositionChanged
        ' TryStart returns False if the watcher has not started within one second.
        HasWatcherStarted = Watcher.TryStart(False, TimeSpan.FromMilliseconds(1000))
    End Sub
    Sub StopWatching()
        ' StartWatching builds a new watcher each time, so removing the handler and disposing the
        ' watcher here keeps handlers and watchers from piling up.
        RemoveHandler Watcher.PositionChanged, AddressOf pos_PositionChanged
        Watcher.Stop()
        Watcher.Dispose()
    End Sub
    Private Sub pos_PositionChanged(ByVal sender As Object, ByVal e As System.Device.Location.GeoPositionChangedEventArgs(Of System.Device.Location.GeoCoordinate))

        ' Example: the sixth identical reading makes this counter 6, which is above 5, so the
        ' position counts as stable. Capping the counter at 6 stops it from growing. Any different
        ' reading resets it to 0 and the position is no longer stable.
        Static lastLat As Integer = 0

        If Not LastPosition Is Nothing AndAlso LastPosition.Position.Location = e.Position.Location Then
            lastLat += 1
            HasStablePosition = lastLat > 5
            If HasStablePosition Then
                lastLat = 6
            End If
        Else
            lastLat = 0
            HasStablePosition = False
            LastPosition = e
        End If
    End Sub
End Class
