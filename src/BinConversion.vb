Namespace Global.Bin

    ''' <summary>
    ''' Conversions between numbers, hexadecimal text and bit strings of "0" and "1" characters,
    ''' most significant bit first.
    ''' </summary>
    Public Module Conversion

        ''' <summary>
        ''' Exactly Width bits of Value; higher bits are dropped.
        ''' </summary>
        Public Function IntToBin(ByVal Value As Integer, ByVal Width As Integer) As String
            Dim Bits As String = ""
            For i As Integer = Width - 1 To 0 Step -1
                Bits &= CStr((Value >> i) And 1)
            Next
            Return Bits
        End Function

        ''' <summary>
        ''' Four bits for each hex digit.
        ''' </summary>
        Public Function HexToBin(ByVal Hex As String) As String
            Dim Bits As String = ""
            For Each Digit As Char In Hex
                Bits &= IntToBin(Convert.ToInt32(Digit.ToString, 16), 4)
            Next
            Return Bits
        End Function

        ''' <summary>
        ''' The bit string read as an unsigned number.
        ''' </summary>
        Public Function BinToUInt(ByVal Bits As String) As ULong
            Dim Value As ULong = 0
            For Each Bit As Char In Bits
                Value = Value * 2UL + CULng(If(Bit = "1"c, 1, 0))
            Next
            Return Value
        End Function

        ''' <summary>
        ''' One upper-case hex digit for each four bits, so "0000100100110110" gives "0936".
        ''' </summary>
        Public Function BinToHex(ByVal Bits As String) As String
            Dim Hex As String = ""
            For i As Integer = 0 To Bits.Length - 1 Step 4
                Hex &= CInt(BinToUInt(Bits.Substring(i, Math.Min(4, Bits.Length - i)))).ToString("X")
            Next
            Return Hex
        End Function

    End Module

End Namespace
