''' <summary>
''' VesselCollection, the Other vessels tab's list: looked up by index and by MMSI, which must agree.
''' </summary>
Public Class VesselCollectionTests

    <Fact>
    Public Sub ReplacingAVesselByIndexDropsTheOldMMSI()
        Dim list As New VesselCollection
        list.Add(New Vessel("235001001", CDbl(0), CDbl(0), "50.8", "-1.1"))
        list.Add(New Vessel("235002002", CDbl(0), CDbl(0), "50.8", "-1.1"))
        list(0) = New Vessel("235003003", CDbl(0), CDbl(0), "50.8", "-1.1")
        Assert.True(list.Item("235001001").IsEmpty)
        Assert.Equal({-1, 0, 1}, {list.GetIndex("235001001"), list.GetIndex("235003003"), list.GetIndex("235002002")})
    End Sub

End Class
