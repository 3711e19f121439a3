' Stands in for the AIS transponder ("the unit") on the far end of the serial line that stubs/with-unit
' makes: mono unit.exe DEVICE [TRAFFIC-FILE] [key=value ...]
' It answers each $DUAIQ query of shared/UNIT.md from its own state, lets each setting sentence that
' follows the password sentence change that state, prints every sentence it receives, and sends the
' next line of TRAFFIC-FILE every "period" ms, in a loop. key=value sets a start state entry (see State).
Module Unit

    ' The unit's state. "000000000" is an MMSI not yet programmed; "gps" is 1 while GPS data is on.
    Private ReadOnly State As New Dictionary(Of String, String) From {
        {"mmsi", "235012345"}, {"callsign", ""}, {"name", ""}, {"dims", "0,0,0,0"}, {"type", "36"},
        {"srm", "01,02,@@@@@@@"}, {"ven", "ABC,01,000001"}, {"swf", "1.0.6"}, {"fpga", "12"},
        {"sno", "SN12345678"}, {"led", "01"}, {"adc", "0000,0000,0045,0047,0256,0213,0168"},
        {"txs", "0000"}, {"ser", "0D36"}, {"alm", "00"}, {"ger", "00"}, {"pwr", "01"}, {"rate", "01"},
        {"stxt", "00,MAYDAY MAYDAY"}, {"ubv", "ROM CORE 1.00 (59842) Jun 27 2012"}, {"gps", "1"},
        {"password", "(--QuaRk--)"}, {"period", "1000"}}
    Private Port As FileStream

    Sub Main(ByVal args() As String)
        Dim Traffic As New List(Of String)
        For Each Arg As String In args.Skip(1)
            If Arg.Contains("=") Then
                State(Arg.Split("="c)(0)) = Arg.Substring(Arg.IndexOf("=") + 1)
            Else
                Traffic.AddRange(File.ReadAllLines(Arg).Where(Function(l) l.Trim <> "" And Not l.StartsWith("#")))
            End If
        Next
        Port = New FileStream(args(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
        Dim Reader As New Thread(AddressOf Receive)
        Reader.IsBackground = True
        Reader.Start(New StreamReader(New FileStream(args(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
        Do
            For Each Line As String In Traffic
                Thread.Sleep(CInt(State("period")))
                ' GPS sentences only while GPS data is on; cleared alarms not when only active ones are wanted.
                If (Line.StartsWith("$GP") Or Line.StartsWith("$GN")) And (State("gps") = "0" Or State("ger") = "02") Then Continue For
                If Line.StartsWith("$AIALR") And Line.Split(","c)(3) = "V" And State("alm") = "01" Then Continue For
                Write(Line)
            Next
            If Traffic.Count = 0 Then Thread.Sleep(1000)
        Loop
    End Sub

    Private Sub Receive(ByVal Reader As Object)
        Dim Armed As Boolean = False ' set by the password sentence, for the next sentence only
        Do
            Dim Line As String = CType(Reader, StreamReader).ReadLine()
            If Line Is Nothing Then End
            Line = Line.Trim()
            If Line = "" Then Continue Do
            Console.WriteLine(Line)
            Dim Star As Integer = Line.IndexOf("*")
            Dim WasArmed As Boolean = Armed
            Armed = False
            ' A sentence without a valid checksum is ignored, as NMEA devices do.
            If Star < 1 OrElse Line.Substring(Star + 1) <> Sum(Line.Substring(1, Star - 1)) Then Continue Do
            Dim f() As String = Line.Substring(1, Star - 1).Split(","c)
            Try
                If f(0) = "DUAIQ" Then
                    Reply(f(1))
                ElseIf f(0) = "PSRT" AndAlso f(1) = "012" AndAlso f(4) = State("password") Then
                    Armed = True
                ElseIf f(0) = "PSRT" AndAlso f(1) = "GPSDATA" Then
                    State("gps") = f(4)
                ElseIf WasArmed Then
                    Apply(f)
                End If
            Catch ex As Exception ' a sentence short of fields, or a bad number: ignored
            End Try
        Loop
    End Sub

    ' Builds the reply to a query from the state.
    Private Sub Reply(ByVal Query As String)
        Select Case Query
            Case "SSD" : Send("$AISSD," & State("callsign").PadRight(7, "@"c) & "," & State("name").PadRight(20, "@"c) & "," & State("dims") & ",0,AI")
            Case "010" : Send("$PSRT,010,,," & State("mmsi"))
            Case "SRM" : Send("$PSRT,SRM," & State("srm"))
            Case "VSD" : Send("$AIVSD," & State("type") & ",,,,,,,,")
            Case "VEN" : Send("$PSRT,VEN," & State("ven"))
            Case "SWF" : Send("$PSRT,SWF," & State("swf") & "," & State("fpga"))
            Case "SNO" : Send("$PSRT,SNO," & State("sno"))
            Case "LED" : Send("$PSRT,LED," & State("led"))
            Case "ADC" : Send("$PSRT,ADC," & State("adc"))
            Case "TXS" : Send("$PSRT,TXS," & If(State("mmsi") = "000000000", "0011", State("txs")))
            Case "SER" : Send("$PSRT,SER,,," & State("ser"))
            Case "ALM" : Send("$PSRT,ALM," & State("alm"))
            Case "GER" : Send("$PSRT,GER," & State("ger"))
            Case "STXT" : Send("$PSRT,STXT," & State("stxt"))
            Case "UBV" : Send("$GPTXT,01,01,02," & State("ubv"))
        End Select
    End Sub

    ' Changes the state by a setting sentence (its fields, address first) sent after the password.
    Private Sub Apply(ByVal f() As String)
        Select Case f(0) & "," & f(1)
            Case "PSRT,010"
                If State("mmsi") = "000000000" And f(4) Like "#########" Then State("mmsi") = f(4)
            Case "PSRT,SRM" : State("srm") = String.Join(",", f, 2, 3)
            Case "PSRT,SER" : State("ser") = f(4)
            Case "PSRT,ALM" : State("alm") = Right(f(2), 2)
            Case "PSRT,GER" : State("ger") = f(2)
            Case "PSRT,PWR" : State("pwr") = f(2)
            Case "PSRT,STXT" : State("stxt") = f(2) & "," & f(3)
            Case "PSRT,RATE"
                State("rate") = CInt(f(3)).ToString("00")
                Send("$PSRT,RATE,18," & State("rate"))
            Case Else
                If f(0) = "AISSD" Then
                    State("callsign") = f(1)
                    State("name") = f(2)
                    State("dims") = String.Join(",", f, 3, 4)
                ElseIf f(0) = "AIVSD" Then
                    State("type") = f(1)
                End If
        End Select
    End Sub

    Private Function Sum(ByVal Body As String) As String
        Dim x As Integer = 0
        For Each ch As Char In Body
            x = x Xor AscW(ch)
        Next
        Return x.ToString("X2")
    End Function

    Private Sub Send(ByVal Sentence As String)
        Write(Sentence & "*" & Sum(Sentence.Substring(1)))
    End Sub

    ' Lines end in LF alone, the program's NewLine (a CR before it would show in Mono's console box).
    Private Sub Write(ByVal Line As String)
        Dim Bytes() As Byte = Text.Encoding.ASCII.GetBytes(Line & vbLf)
        SyncLock Port
            Port.Write(Bytes, 0, Bytes.Length)
            Port.Flush()
        End SyncLock
    End Sub

End Module
