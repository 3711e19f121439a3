Imports Bin.Conversion

''' <summary>
''' The bit conversions that the SER setting (ButtonUpdateBaud_Click) and the SER and LED reply
''' parsers rest on.
''' </summary>
Public Class BinConversionTests

    <Fact>
    Public Sub SerWordReadsBackToTheSameBaudCodes()
        ' The expected word traces as 0000, then 100 for code 4, 100, then 110 for code 6, then
        ' 110, which regrouped in fours is 0000 1001 0011 0110, hex 0936.
        Assert.Equal("0936", BinToHex("0000" & IntToBin(4, 3) & "100" & IntToBin(6, 3) & "110"))
        For rs232 As Integer = 3 To 7
            For rs422 As Integer = 3 To 6
                ' Going through hex and back must keep all 16 bits, so the two three-bit codes are
                ' read back from offsets 4 and 10.
                Dim Word As String = HexToBin(BinToHex("0000" & IntToBin(rs232, 3) & "100" & IntToBin(rs422, 3) & "110"))
                Assert.Equal(16, Word.Length)
                Assert.Equal(CULng(rs232), BinToUInt(Word.Substring(4, 3)))
                Assert.Equal(CULng(rs422), BinToUInt(Word.Substring(10, 3)))
            Next
        Next
        Assert.Equal("1010101111001101", HexToBin("ABCD"))
    End Sub

    <Fact>
    Public Sub IntToBinGivesExactlyTheWidthAsked()
        Assert.Equal("1001", IntToBin(9, 4))
        Assert.Equal("0000", IntToBin(0, 4))
        Assert.Equal("010", IntToBin(-1 + 3, 3))
    End Sub

End Class
