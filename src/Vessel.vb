''' <summary>
''' A vessel, base station or aid to navigation heard on the VDL: one row of the Other vessels tab.
''' </summary>
Public Class Vessel
    ''' <summary>
    ''' Nothing for an empty vessel.
    ''' </summary>
    Public MMSI As String
    Public Name As String
    Public CallSign As String
    Public VendorID As String
    ''' <summary>
    ''' "A", "B", "Base" or "AtoN"
    ''' </summary>
    Public AISClass As String
    Public SOG As Double
    Public COG As Double
    ''' <summary>
    ''' Degrees and minutes with the hemisphere letter, as on the GPS tab (51°30.0000N).
    ''' </summary>
    Public LatDegrees As String
    Public LonDegrees As String
    ''' <summary>
    ''' Nautical miles from own position, set by CalcMyDistance.
    ''' </summary>
    Public Distance As Double
    ''' <summary>
    ''' Seconds since the last report.
    ''' </summary>
    Public Age As Integer
    ''' <summary>
    ''' Whether the vessel is listed.
    ''' </summary>
    Public Display As Boolean

    Private DecimalLat As Double
    Private DecimalLon As Double

    ''' <summary>
    ''' An empty vessel, the answer for an unknown MMSI.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' A vessel from a report; Lat and Lon are decimal degrees as text, south and west negative.
    ''' </summary>
    Public Sub New(ByVal MMSI As String, ByVal COG As Double, ByVal SOG As Double, ByVal Lat As String, ByVal Lon As String)
        Me.MMSI = MMSI
        Me.COG = COG
        Me.SOG = SOG
        DecimalLat = CDbl(Lat)
        DecimalLon = CDbl(Lon)
        LatDegrees = ToDegreesMinutes(DecimalLat, "00", "N", "S")
        LonDegrees = ToDegreesMinutes(DecimalLon, "000", "E", "W")
        Age = 0
        Display = True
    End Sub

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            Return MMSI Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' Sets Distance, the great circle distance in nautical miles (one minute of arc each) from
    ''' own position in decimal degrees.
    ''' </summary>
    Public Sub CalcMyDistance(ByVal MyLat As Double, ByVal MyLon As Double)
        Dim toRad As Double = Math.PI / 180
        Dim a As Double = Math.Sin((DecimalLat - MyLat) * toRad / 2) ^ 2 + _
            Math.Cos(MyLat * toRad) * Math.Cos(DecimalLat * toRad) * Math.Sin((DecimalLon - MyLon) * toRad / 2) ^ 2
        Distance = Math.Round(2 * Math.Asin(Math.Sqrt(a)) / toRad * 60, 2)
    End Sub

    Private Shared Function ToDegreesMinutes(ByVal value As Double, ByVal DegreeFormat As String, ByVal Positive As String, ByVal Negative As String) As String
        Dim minutes As Double = Math.Round(Math.Abs(value) * 60, 4)
        Dim degrees As Integer = Math.Floor(minutes / 60)
        minutes -= degrees * 60
        Return degrees.ToString(DegreeFormat) & ChrW(176) & _
            minutes.ToString("00.0000", Globalization.CultureInfo.InvariantCulture) & IIf(value < 0, Negative, Positive)
    End Function
End Class
