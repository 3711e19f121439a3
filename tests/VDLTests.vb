''' <summary>
''' VDL and Vessel on real !AIVDM sentences. Each payload was armoured from a bit string composed by
''' hand from the ITU-R M.1371 layout; the comments give the values that went in.
''' </summary>
Public Class VDLTests
    Private ReadOnly conv As New VDL

    ''' <summary>
    ''' The payload bits and fill bit count of a sentence, split as ParseAIVDMString does.
    ''' </summary>
    Private Function Bits(ByVal sentence As String, Optional ByRef fill As Integer = 0) As String
        Dim f() As String = sentence.Split(","c)
        fill = CInt(f(6).Substring(0, 1))
        Return conv.VDLStringToBin(f(5))
    End Function

    <Fact>
    Public Sub Armouring()
        ' "0" is 0, "W" (87 - 48 = 39) is 39, "`" (96 - 48 - 8) is 40, "w" is 63.
        Assert.Equal("000000100111101000111111", conv.VDLStringToBin("0W`w"))
    End Sub

    <Fact>
    Public Sub Type1_SouthWest()
        ' MMSI 235012345, SOG 12.3 kn, lon 70.25 W, lat 33.5 S, COG 271.4.
        Dim s As String = "!AIVDM,1,1,,A,13P80v@01sJvJtQdm<H:Vgv00000,0*5B"
        Dim m As VDL.VDLMsg1 = conv.ParseMessage1(Bits(s))
        Assert.Equal("235012345", m.MMSI)
        Assert.Equal(12.3, m.SOG, 6)
        Assert.Equal(271.4, m.COG, 6)
        Assert.Equal(-33.5, m.Lat, 6)
        Assert.Equal(-70.25, m.Lon, 6)
        Dim v As New Vessel(m.MMSI, m.COG, m.SOG, CStr(m.Lat), CStr(m.Lon))
        Assert.Equal("33" & ChrW(176) & "30.0000S", v.LatDegrees)
        Assert.Equal("070" & ChrW(176) & "15.0000W", v.LonDegrees)
    End Sub

    <Fact>
    Public Sub Type4_BaseStation()
        ' MMSI 002320001, lon 1.25 E, lat 50 N.
        Dim m As VDL.VDLMsg4 = conv.ParseMessage4(Bits("!AIVDM,1,1,,A,402=VPAvQ@d00P5f=PLW3P700000,0*78"))
        Assert.Equal("002320001", m.MMSI)
        Assert.Equal(50.0, m.Lat, 6)
        Assert.Equal(1.25, m.Lon, 6)
        Dim v As New Vessel(m.MMSI, CDbl(0), CDbl(0), CStr(m.Lat), CStr(m.Lon))
        Assert.Equal("50" & ChrW(176) & "00.0000N", v.LatDegrees)
        Assert.Equal("001" & ChrW(176) & "15.0000E", v.LonDegrees)
    End Sub

    <Fact>
    Public Sub Type5_TwoSentences()
        ' MMSI 235012345, call sign "MABC1@@", name "SEA SPRITE" and 10 spaces.
        Dim p1 As String = "!AIVDM,2,1,3,A,53P80v@0000Tl48?401<D61=18U@F2222222220U,0*0F"
        Dim p2 As String = "!AIVDM,2,2,3,A,1@53240007Q3mQDP000000000000000,2*1B"
        Assert.Equal("", conv.MultiPartMessage(2, 1, 3, p1.Split(","c)(5)))
        Dim payload As String = conv.MultiPartMessage(2, 2, 3, p2.Split(","c)(5))
        Assert.Equal(5, conv.GetVDLMessageID(payload))
        Dim m As VDL.VDLMsg5 = conv.ParseMessage5(conv.VDLStringToBin(payload))
        Assert.Equal("235012345", m.MMSI)
        Assert.Equal("MABC1", m.CallSign)
        Assert.Equal("SEA SPRITE", m.Name)
    End Sub

    <Fact>
    Public Sub MultiPart_InterleavedIds()
        Assert.Equal("", conv.MultiPartMessage(3, 1, 1, "a1"))
        Assert.Equal("", conv.MultiPartMessage(2, 1, 2, "b1"))
        Assert.Equal("", conv.MultiPartMessage(3, 2, 1, "a2"))
        Assert.Equal("b1b2", conv.MultiPartMessage(2, 2, 2, "b2"))
        Assert.Equal("a1a2a3", conv.MultiPartMessage(3, 3, 1, "a3"))
        ' Part 3 of the next id 2 is lost: a new part 1 drops the stale part 2.
        conv.MultiPartMessage(3, 1, 2, "c1")
        conv.MultiPartMessage(3, 2, 2, "c2")
        Assert.Equal("", conv.MultiPartMessage(3, 1, 2, "d1"))
        Assert.Equal("", conv.MultiPartMessage(3, 3, 2, "d3"))
    End Sub

    <Fact>
    Public Sub Type8_DataWithoutFillBits()
        ' MMSI 235012345, DAC 235, FI 10, data DEADBEEF, 2 fill bits.
        Dim fill As Integer
        Dim b As String = Bits("!AIVDM,1,1,,A,83P80v@rjeregft,2*5E", fill)
        Dim m As VDL.VDLMsg8 = conv.ParseMessage8(b, fill)
        Assert.Equal("235012345", m.MMSI)
        Assert.Equal("DEADBEEF", m.Data)
    End Sub

    <Fact>
    Public Sub Type12_AddressedText()
        ' From 235012345 to 211000001, text "HELLO".
        Dim m As VDL.VDLMsg12 = conv.ParseMessage12(Bits("!AIVDM,1,1,,A,<3P80v@jCVd485<<?,0*5A"))
        Assert.Equal("235012345", m.MMSI)
        Assert.Equal("HELLO", m.SRMText)
    End Sub

    <Fact>
    Public Sub Type14_BroadcastText()
        ' From 235012345, text "SOS TEST", 2 fill bits.
        Dim fill As Integer
        Dim b As String = Bits("!AIVDM,1,1,,A,>3P80vA<u>1@E=@,2*78", fill)
        Dim m As VDL.VDLMsg14 = conv.ParseMessage14(b, fill)
        Assert.Equal("235012345", m.MMSI)
        Assert.Equal("SOS TEST", m.SRMText)
    End Sub

    <Fact>
    Public Sub Type18_SouthEast()
        ' MMSI 503123456, SOG 5.5 kn, lon 151.25 E, lat 33.75 S, COG 90.
        Dim m As VDL.VDLMsg18 = conv.ParseMessage18(Bits("!AIVDM,1,1,,A,B7Ol>000=re5pHK;0W0pCwP5h000,0*07"))
        Assert.Equal("503123456", m.MMSI)
        Assert.Equal(5.5, m.SOG, 6)
        Assert.Equal(90.0, m.COG, 6)
        Assert.Equal(-33.75, m.Lat, 6)
        Assert.Equal(151.25, m.Lon, 6)
    End Sub

    <Fact>
    Public Sub Type21_AidToNavigation()
        ' MMSI 992351234, name "BUOY 7" and "@" padding, lon 4.5 W, lat 50.25 N.
        Dim m As VDL.VDLMsg21 = conv.ParseMessage21(Bits("!AIVDM,1,1,,A,E>jHD0PQ:WdhKP0000000000000?mdlP>H6f000000v000,4*2E"))
        Assert.Equal("992351234", m.MMSI)
        Assert.Equal("BUOY 7", m.Name)
        Assert.Equal(50.25, m.Lat, 6)
        Assert.Equal(-4.5, m.Lon, 6)
    End Sub

    <Fact>
    Public Sub Type24_PartsAAndB()
        ' Part A: MMSI 503123456, name "WAVE DANCER". Part B: vendor "XYZABCD", call sign "VJN45@@".
        Dim a As VDL.VDLMsg24 = conv.ParseMessage24(Bits("!AIVDM,1,1,,A,H7Ol>01L5HF0@4p<E8000000000,2*75"))
        Assert.Equal(0, a.ThisMessagePart)
        Assert.Equal("503123456", a.PartA.MMSI)
        Assert.Equal("WAVE DANCER", a.PartA.Name)
        Dim b As VDL.VDLMsg24 = conv.ParseMessage24(Bits("!AIVDM,1,1,,A,H7Ol>04UHIJ1234F:>lm00000000,0*19"))
        Assert.Equal(1, b.ThisMessagePart)
        Assert.Equal("503123456", b.PartB.MMSI)
        Assert.Equal("XYZABCD", b.PartB.VendorID)
        Assert.Equal("VJN45", b.PartB.CallSign)
    End Sub

    <Fact>
    Public Sub Distance_OneDegreeOfLatitude()
        ' One degree along a meridian, or along the equator, is 60 NM.
        Dim v As New Vessel("235012345", CDbl(0), CDbl(0), CStr(51.5), CStr(-0.5))
        v.CalcMyDistance(50.5, -0.5)
        Assert.Equal(60.0, v.Distance, 2)
        v = New Vessel("235012345", CDbl(0), CDbl(0), CStr(0.0), CStr(1.0))
        v.CalcMyDistance(0.0, 0.0)
        Assert.Equal(60.0, v.Distance, 2)
    End Sub
End Class
