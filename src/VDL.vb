''' <summary>
''' Decodes the payloads of received !AIVDM sentences (ITU-R M.1371). Bit positions count from 0
''' at the first bit of the message ID.
''' </summary>
Public Class VDL

    ''' <summary>
    ''' Parts of multi-part messages still being collected, keyed by sequential message id.
    ''' </summary>
    Private PendingParts As New Hashtable

    ''' <summary>Class A position report, types 1 to 3.</summary>
    Public Structure VDLMsg1
        Public MMSI As String
        ''' <summary>Knots</summary>
        Public SOG As Double
        ''' <summary>Degrees</summary>
        Public COG As Double
        ''' <summary>Decimal degrees, south and west negative</summary>
        Public Lat As Double
        Public Lon As Double
    End Structure

    Public Structure VDLMsg4
        Public MMSI As String
        Public Lat As Double
        Public Lon As Double
    End Structure

    Public Structure VDLMsg5
        Public MMSI As String
        Public Name As String
        Public CallSign As String
    End Structure

    Public Structure VDLMsg8
        Public MMSI As String
        ''' <summary>Application data as hexadecimal text</summary>
        Public Data As String
    End Structure

    Public Structure VDLMsg12
        Public MMSI As String
        Public SRMText As String
    End Structure

    Public Structure VDLMsg14
        Public MMSI As String
        Public SRMText As String
    End Structure

    ''' <summary>Class B position report.</summary>
    Public Structure VDLMsg18
        Public MMSI As String
        Public SOG As Double
        Public COG As Double
        Public Lat As Double
        Public Lon As Double
    End Structure

    Public Structure VDLMsg21
        Public MMSI As String
        Public Name As String
        Public Lat As Double
        Public Lon As Double
    End Structure

    Public Structure VDLMsg24A
        Public MMSI As String
        Public Name As String
    End Structure

    Public Structure VDLMsg24B
        Public MMSI As String
        Public CallSign As String
        Public VendorID As String
    End Structure

    ''' <summary>
    ''' Only the part named by ThisMessagePart (0 part A, 1 part B) is filled in.
    ''' </summary>
    Public Structure VDLMsg24
        Public ThisMessagePart As Integer
        Public PartA As VDLMsg24A
        Public PartB As VDLMsg24B
    End Structure

    ''' <summary>
    ''' Undoes the 6-bit armouring: each character gives 6 bits, most significant first.
    ''' </summary>
    Public Function VDLStringToBin(ByVal VDLString As String) As String
        Dim sb As New System.Text.StringBuilder
        For Each c As Char In VDLString
            Dim value As Integer = AscW(c) - 48
            If value > 40 Then value -= 8
            sb.Append(Convert.ToString(value, 2).PadLeft(6, "0"c))
        Next
        Return sb.ToString
    End Function

    Public Function GetVDLMessageID(ByVal VDLString As String) As Integer
        Return Convert.ToInt32(VDLStringToBin(VDLString.Substring(0, 1)), 2)
    End Function

    ''' <summary>
    ''' Collects the parts of one sequential message id. Returns "" until every part has come, then
    ''' the payloads joined in part order. Part 1 starts the message afresh.
    ''' </summary>
    Public Function MultiPartMessage(ByVal NumSentences As Integer, ByVal PartNo As Integer, ByVal SequenceID As Integer, ByVal VDLString As String) As String
        Dim parts As String() = PendingParts(SequenceID)
        If PartNo = 1 OrElse parts Is Nothing OrElse parts.Length <> NumSentences Then
            ReDim parts(NumSentences - 1)
            PendingParts(SequenceID) = parts
        End If
        parts(PartNo - 1) = VDLString
        If Array.IndexOf(parts, Nothing) >= 0 Then Return ""
        PendingParts.Remove(SequenceID)
        Return String.Concat(parts)
    End Function

    Public Function ParseMessage1(ByVal bits As String) As VDLMsg1
        Dim msg As New VDLMsg1
        msg.MMSI = GetMMSI(bits)
        msg.SOG = GetUInt(bits, 50, 10) / 10
        msg.Lon = GetDegrees(bits, 61, 28)
        msg.Lat = GetDegrees(bits, 89, 27)
        msg.COG = GetUInt(bits, 116, 12) / 10
        Return msg
    End Function

    Public Function ParseMessage4(ByVal bits As String) As VDLMsg4
        Dim msg As New VDLMsg4
        msg.MMSI = GetMMSI(bits)
        msg.Lon = GetDegrees(bits, 79, 28)
        msg.Lat = GetDegrees(bits, 107, 27)
        Return msg
    End Function

    Public Function ParseMessage5(ByVal bits As String) As VDLMsg5
        Dim msg As New VDLMsg5
        msg.MMSI = GetMMSI(bits)
        msg.CallSign = GetText(bits.Substring(70, 42))
        msg.Name = GetText(bits.Substring(112, 120))
        Return msg
    End Function

    Public Function ParseMessage8(ByVal bits As String, ByVal FillBits As Integer) As VDLMsg8
        Dim msg As New VDLMsg8
        msg.MMSI = GetMMSI(bits)
        Dim data As String = bits.Substring(56, bits.Length - FillBits - 56)
        msg.Data = Bin.Conversion.BinToHex(data.PadRight((data.Length + 3) \ 4 * 4, "0"c))
        Return msg
    End Function

    Public Function ParseMessage12(ByVal bits As String) As VDLMsg12
        Dim msg As New VDLMsg12
        msg.MMSI = GetMMSI(bits)
        msg.SRMText = GetText(bits.Substring(72))
        Return msg
    End Function

    Public Function ParseMessage14(ByVal bits As String, ByVal FillBits As Integer) As VDLMsg14
        Dim msg As New VDLMsg14
        msg.MMSI = GetMMSI(bits)
        msg.SRMText = GetText(bits.Substring(40, bits.Length - FillBits - 40))
        Return msg
    End Function

    Public Function ParseMessage18(ByVal bits As String) As VDLMsg18
        Dim msg As New VDLMsg18
        msg.MMSI = GetMMSI(bits)
        msg.SOG = GetUInt(bits, 46, 10) / 10
        msg.Lon = GetDegrees(bits, 57, 28)
        msg.Lat = GetDegrees(bits, 85, 27)
        msg.COG = GetUInt(bits, 112, 12) / 10
        Return msg
    End Function

    Public Function ParseMessage21(ByVal bits As String) As VDLMsg21
        Dim msg As New VDLMsg21
        msg.MMSI = GetMMSI(bits)
        msg.Name = GetText(bits.Substring(43, 120))
        msg.Lon = GetDegrees(bits, 164, 28)
        msg.Lat = GetDegrees(bits, 192, 27)
        Return msg
    End Function

    Public Function ParseMessage24(ByVal bits As String) As VDLMsg24
        Dim msg As New VDLMsg24
        msg.ThisMessagePart = GetUInt(bits, 38, 2)
        If msg.ThisMessagePart = 0 Then
            msg.PartA.MMSI = GetMMSI(bits)
            msg.PartA.Name = GetText(bits.Substring(40, 120))
        Else
            msg.PartB.MMSI = GetMMSI(bits)
            msg.PartB.VendorID = GetText(bits.Substring(48, 42))
            msg.PartB.CallSign = GetText(bits.Substring(90, 42))
        End If
        Return msg
    End Function

    ''' <summary>
    ''' Bits 8 to 37 as a 9-digit MMSI.
    ''' </summary>
    Private Function GetMMSI(ByVal bits As String) As String
        Return GetUInt(bits, 8, 30).ToString("D9")
    End Function

    Private Function GetUInt(ByVal bits As String, ByVal start As Integer, ByVal length As Integer) As Long
        Return Convert.ToInt64(bits.Substring(start, length), 2)
    End Function

    ''' <summary>
    ''' A signed (two's complement) field in 1/10000 minute, as decimal degrees.
    ''' </summary>
    Private Function GetDegrees(ByVal bits As String, ByVal start As Integer, ByVal length As Integer) As Double
        Dim value As Long = GetUInt(bits, start, length)
        If bits(start) = "1"c Then value -= (1L << length)
        Return value / 600000
    End Function

    ''' <summary>
    ''' 6-bit ASCII (values below 32 add 64), trailing "@" and spaces removed. A partial last
    ''' character is dropped.
    ''' </summary>
    Private Function GetText(ByVal bits As String) As String
        Dim sb As New System.Text.StringBuilder
        For i As Integer = 0 To bits.Length - 6 Step 6
            Dim value As Integer = Convert.ToInt32(bits.Substring(i, 6), 2)
            If value < 32 Then value += 64
            sb.Append(ChrW(value))
        Next
        Return sb.ToString.TrimEnd("@"c, " "c)
    End Function
End Class
