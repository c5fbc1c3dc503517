' Stand-in for the device's location service (Mono has no System.Device). Its readings are the
' user's: LOCATION_READINGS names a text file with one "latitude longitude" reading a line.
Namespace System.Device.Location
    Public Class GeoCoordinateWatcher
        Implements IDisposable

        Private Const ReadingInterval As Integer = 400
        Private Running As Boolean

        Public Event PositionChanged As EventHandler(Of GeoPositionChangedEventArgs(Of GeoCoordinate))

        ''' <summary>
        ''' Returns False, as with no location device, where LOCATION_READINGS is unset or its file
        ''' is missing or holds no reading. Otherwise raises PositionChanged from a background
        ''' thread, one reading every ReadingInterval ms in file order, repeating the last until Stop.
        ''' </summary>
        Public Function TryStart(ByVal suppressPermissionPrompt As Boolean, ByVal timeout As TimeSpan) As Boolean
            Dim path As String = Environment.GetEnvironmentVariable("LOCATION_READINGS")
            If String.IsNullOrEmpty(path) OrElse Not IO.File.Exists(path) Then Return False
            Dim readings As New List(Of GeoCoordinate)
            For Each line As String In IO.File.ReadAllLines(path)
                Dim parts() As String = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                Dim latitude, longitude As Double
                If parts.Length = 2 AndAlso Double.TryParse(parts(0), NumberStyles.Float, CultureInfo.InvariantCulture, latitude) AndAlso
                   Double.TryParse(parts(1), NumberStyles.Float, CultureInfo.InvariantCulture, longitude) Then
                    readings.Add(New GeoCoordinate(latitude, longitude))
                End If
            Next
            If readings.Count = 0 Then Return False
            Running = True
            Dim feeder As New Thread(Sub() Feed(readings))
            feeder.IsBackground = True
            feeder.Start()
            Return True
        End Function

        Public Sub [Stop]()
            Running = False
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub

        Private Sub Feed(ByVal readings As List(Of GeoCoordinate))
            Dim index As Integer = 0
            Do While Running
                RaiseEvent PositionChanged(Me, New GeoPositionChangedEventArgs(Of GeoCoordinate)(New GeoPosition(Of GeoCoordinate)(readings(index))))
                index = Math.Min(index + 1, readings.Count - 1)
                Thread.Sleep(ReadingInterval)
            Loop
        End Sub
    End Class

    Public Class GeoCoordinate
        Public Sub New(ByVal latitude As Double, ByVal longitude As Double)
            Me.Latitude = latitude
            Me.Longitude = longitude
        End Sub

        Public ReadOnly Property Latitude As Double
        Public ReadOnly Property Longitude As Double

        Public Shared Operator =(ByVal left As GeoCoordinate, ByVal right As GeoCoordinate) As Boolean
            Return left.Latitude = right.Latitude AndAlso left.Longitude = right.Longitude
        End Operator

        Public Shared Operator <>(ByVal left As GeoCoordinate, ByVal right As GeoCoordinate) As Boolean
            Return Not left = right
        End Operator
    End Class

    Public Class GeoPosition(Of T)
        Public Sub New(ByVal location As T)
            Me.Location = location
        End Sub

        Public ReadOnly Property Location As T
    End Class

    Public Class GeoPositionChangedEventArgs(Of T)
        Inherits EventArgs

        Public Sub New(ByVal position As GeoPosition(Of T))
            Me.Position = position
        End Sub

        Public ReadOnly Property Position As GeoPosition(Of T)
    End Class
End Namespace
