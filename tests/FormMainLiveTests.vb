Imports System.Linq
Imports System.Reflection
Imports System.Threading

''' <summary>
''' The jobs that talk to the unit, through the real serial path: the stand-in unit answers on
''' /dev/ttyUSB0 and writes every sentence it receives to $UNIT_LOG; nobody answers on /dev/ttyUSB1.
''' The unit must start without an MMSI: stubs/with-unit -u stubs/unit/traffic.txt -s mmsi=000000000 ...
''' </summary>
Public Class FormMainLiveTests

    ''' <summary>
    ''' The sentence the form sends before each setting it writes to the unit; the unit log checks
    ''' look for it in front of each one.
    ''' </summary>
    Const Password As String = "$PSRT,012,,,(--QuaRk--)*4B"

    ''' <summary>The sentences the unit receives from its creation on.</summary>
    Private Class UnitLog
        ''' <summary>
        ''' The log length when the object is made, so Lines only returns sentences received after
        ''' it; tests therefore make a UnitLog just before the action they check.
        ''' </summary>
        Private ReadOnly Start As Long = New IO.FileInfo(Path).Length

        Private Shared ReadOnly Property Path As String
            Get
                Return Environment.GetEnvironmentVariable("UNIT_LOG")
            End Get
        End Property

        Public Function Lines() As String()
            ' FileShare.ReadWrite lets the log be read while the unit still has it open for
            ' writing.
            Using s As New IO.FileStream(Path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                s.Seek(Start, IO.SeekOrigin.Begin)
                Return New IO.StreamReader(s).ReadToEnd.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            End Using
        End Function

        ''' <summary>Waits until the unit has received these sentences one right after another.</summary>
        Public Function WaitFor(ByVal ParamArray sentences() As String) As Boolean
            Dim watch = Diagnostics.Stopwatch.StartNew
            Do
                ' Wrapping both sides in line feeds matches whole lines in a row: "$DUAIQ,SWF*26"
                ' followed directly by "$DUAIQ,SNO*36" matches, but not as part of a longer line
                ' or with another line between them.
                If (vbLf & String.Join(vbLf, Lines()) & vbLf).Contains(vbLf & String.Join(vbLf, sentences) & vbLf) Then Return True
                Threading.Thread.Sleep(50)
            Loop While watch.ElapsedMilliseconds < 10000
            Return False
        End Function
    End Class

    ''' <summary>Chooses the port, clicks Connect and waits for "Connected".</summary>
    Private Shared Sub Connect(ByVal h As FormHarness)
        Dim w = h.Window
        h.Run(Sub()
                  w.ComboBoxCOMPort.SelectedItem = "/dev/ttyUSB0"
                  w.ButtonConnect.PerformClick()
              End Sub)
        ' Allows 15 seconds, more than the 10-second default of WaitFor.
        Assert.True(h.WaitFor(Function() w.ConnectionStatusLabel.Text = "Connected", 15000), "No connection to the unit")
    End Sub

    ''' <summary>Clicks a button that opens a message box or dialog, without waiting for it.</summary>
    Private Shared Sub ClickLater(ByVal h As FormHarness, ByVal b As Button)
        ' The box is modal, so the click is posted and the test thread stays free to find and
        ' dismiss it.
        h.Window.BeginInvoke(New Action(AddressOf b.PerformClick))
    End Sub

    ''' <summary>Waits for a message box (or DialogMMSI), clicks OK, waits for it to close and returns its message.</summary>
    Private Shared Function Dismiss(ByVal h As FormHarness, Optional ByVal timeoutMs As Integer = 10000) As String
        Dim box = h.OtherWindow("OK", timeoutMs)
        ' Waiting for the box to close keeps a following Dismiss from finding the same box again.
        Assert.True(h.WaitFor(Function() Not box.Visible))
        ' The text of a message box is read from its non-public field msgbox_text; DialogMMSI
        ' shows its text in LabelMMSIWarn instead.
        Return h.Get(Function() If(TypeOf box Is DialogMMSI, CType(box, DialogMMSI).LabelMMSIWarn.Text,
            CStr(box.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box))))
    End Function

    ''' <summary>Leaves the tab and comes back, which asks the unit again.</summary>
    Private Shared Sub Reenter(ByVal h As FormHarness, ByVal tab As TabPage)
        h.Run(Sub()
                  ' Leaving for SerialTab and coming back makes the tab ask the unit again.
                  h.Window.TabControl.SelectedTab = h.Window.SerialTab
                  h.Window.TabControl.SelectedTab = tab
              End Sub)
    End Sub

    <Fact>
    Public Sub ConnectFindsTheUnitAndEnablesTheTabs()
        Using h As New FormHarness
            Dim w = h.Window
            Dim log As New UnitLog
            ' No port is chosen, so the first check also shows which port was preselected.
            h.Run(AddressOf w.ButtonConnect.PerformClick)
            ' Read straight after the click, before the unit can answer.
            Assert.Equal({"/dev/ttyUSB0", "Connecting....", "38400 Baud"}, h.Get(Function() New String() {
                w.ComboBoxCOMPort.Text, w.ConnectionStatusLabel.Text, w.ToolStripStatusLabelBaud.Text}))
            Assert.False(h.Get(Function() w.TabControl.Enabled))
            Assert.True(h.WaitFor(Function() w.ConnectionStatusLabel.Text = "Connected", 15000))
            Assert.True(h.Get(Function() w.TabControl.Enabled AndAlso Not w.ButtonConnect.Enabled AndAlso w.ButtonDisconnect.Enabled))
            ' It asked for static data and versions, and shows the replies.
            Assert.True(log.WaitFor("$DUAIQ,SSD*20", "$DUAIQ,010*55", "$DUAIQ,SRM*28", "$DUAIQ,VSD*25", "$DUAIQ,VEN*39"))
            Assert.True(log.WaitFor("$DUAIQ,SWF*26", "$DUAIQ,SNO*36"))
            Assert.True(h.WaitFor(Function() w.LabelSerNo.Text = "12345678" AndAlso w.LabelMainSWVer.Text = "1.0.6"))
            Assert.Matches("^\d{9}$", h.Get(Function() w.MaskedTextBoxMMSI.Text))
        End Using
    End Sub

    <Fact>
    Public Sub NoUnitAnsweringGivesUpAfterTenSeconds()
        Using h As New FormHarness
            Dim w = h.Window
            h.Run(Sub() w.ComboBoxCOMPort.SelectedItem = "/dev/ttyUSB1")
            Dim watch = Diagnostics.Stopwatch.StartNew
            h.Run(AddressOf w.ButtonConnect.PerformClick)
            Assert.Equal("Connecting....", h.Get(Function() w.ConnectionStatusLabel.Text))
            ' The message box comes only after the wait for an answer ends, so the timeout here is
            ' 20 seconds.
            Assert.Equal("No unit detected on /dev/ttyUSB1. Please check power and data connections", Dismiss(h, 20000))
            ' The elapsed time shows the wait lasted about ten seconds.
            Assert.InRange(watch.ElapsedMilliseconds, 9000, 20000)
            Assert.True(h.WaitFor(Function() w.ConnectionStatusLabel.Text = "Disconnected"))
            Assert.Equal({False, False, True}, h.Get(Function() New Boolean() {w.SerialPort1.IsOpen, w.TabControl.Enabled, w.ButtonConnect.Enabled}))
        End Using
    End Sub

    <Fact>
    Public Sub DisconnectClosesThePortAndResetsTheTabs()
        Using h As New FormHarness
            Dim w = h.Window
            Connect(h)
            ' Waits for data from the unit, so the clearing after Disconnect can be seen.
            Assert.True(h.WaitFor(Function() w.LabelSerNo.Text = "12345678" AndAlso w.MaskedTextBoxMMSI.Text <> ""))
            h.Run(AddressOf w.ButtonDisconnect.PerformClick)
            Assert.Equal({"Disconnected", "", "?", "proAIS"}, h.Get(Function() New String() {
                w.ConnectionStatusLabel.Text, w.MaskedTextBoxMMSI.Text, w.LabelSerNo.Text, w.Text}))
            Assert.Equal({False, False, True, False}, h.Get(Function() New Boolean() {
                w.SerialPort1.IsOpen, w.TabControl.Enabled, w.ButtonConnect.Enabled, w.ButtonDisconnect.Enabled}))
            Assert.Same(w.StaticTab, h.Get(Function() w.TabControl.SelectedTab))
        End Using
    End Sub

    <Fact>
    Public Sub ConsoleSendAppendsTheChecksum()
        Using h As New FormHarness
            Dim w = h.Window
            Connect(h)
            ' Made after connecting, so the queries sent while connecting are not in its lines.
            Dim log As New UnitLog
            h.Run(Sub()
                      w.TabControl.SelectedTab = w.SerialTab
                      w.TextBoxConsole.Clear()
                      ' Two lines in one entry; each must reach the unit on its own with a
                      ' checksum appended.
                      w.TextBoxSerialEntry.Text = "$DUAIQ,SWF" & vbCrLf & "$DUAIQ,SNO"
                      w.CheckBoxAddChkSum.Checked = True
                      w.ButtonSerialSend.PerformClick()
                  End Sub)
            Assert.True(log.WaitFor("$DUAIQ,SWF*26", "$DUAIQ,SNO*36"))
            ' The unit's replies show in the console.
            Assert.True(h.WaitFor(Function() w.TextBoxConsole.Text.Contains("$PSRT,SWF,1.0.6,12*") AndAlso
                                             w.TextBoxConsole.Text.Contains("$PSRT,SNO,SN12345678*")))
        End Using
    End Sub

    <Fact>
    Public Sub StaticUpdateSendsEachSentenceAfterThePassword()
        Using h As New FormHarness
            Dim w = h.Window
            Connect(h)
            Dim log As New UnitLog
            h.Run(Sub()
                      w.TabControl.SelectedTab = w.StaticTab
                      w.MaskedTextBoxName.Text = "TEST VESSEL"
                      w.MaskedTextBoxCallSign.Text = "ABC1234"
                      w.MaskedTextBoxDimA.Text = "12"
                      w.MaskedTextBoxDimB.Text = "8"
                      w.MaskedTextBoxDimC.Text = "3"
                      w.MaskedTextBoxDimD.Text = "4"
                      ' Index 8 is sent as vessel type 037 and shows again as "37 ".
                      w.ComboBoxVesselType.SelectedIndex = 8
                      w.RadioButtonSWSRM.Checked = True
                  End Sub)
            ClickLater(h, w.ButtonUpdateStatic)
            Assert.Equal("Static data updated", Dismiss(h))
            ' Each of the three sentences must come directly after its own password sentence.
            Assert.True(log.WaitFor(Password, "$AISSD,ABC1234,TEST VESSEL,12,8,3,4,1,0*19", Password, "$AIVSD,037,,,,,,,,*51",
                                    Password, "$PSRT,SRM,01,01,PRINOLOR@@*52"))
            ' The next query shows what the unit now holds.
            h.Run(Sub()
                      ' The boxes are cleared, so the values seen after Reenter can only come from
                      ' the unit's reply.
                      w.MaskedTextBoxName.Text = ""
                      w.MaskedTextBoxCallSign.Text = ""
                      w.MaskedTextBoxDimA.Text = ""
                      w.ComboBoxVesselType.SelectedIndex = 0
                      w.RadioButtonSWNone.Checked = True
                  End Sub)
            Reenter(h, w.StaticTab)
            Assert.True(h.WaitFor(Function() w.MaskedTextBoxName.Text = "TEST VESSEL" AndAlso w.ComboBoxVesselType.Text.StartsWith("37 ")))
            Assert.Equal({"ABC1234", "12", "8", "3", "4"}, h.Get(Function() New String() {w.MaskedTextBoxCallSign.Text,
                w.MaskedTextBoxDimA.Text.Trim, w.MaskedTextBoxDimB.Text.Trim, w.MaskedTextBoxDimC.Text.Trim, w.MaskedTextBoxDimD.Text.Trim}))
            Assert.True(h.Get(Function() w.RadioButtonSWSRM.Checked))
        End Using
    End Sub

    <Fact>
    Public Sub MmsiIsProgrammedOnlyWhenNineDigitsAndConfirmed()
        Using h As New FormHarness
            Dim w = h.Window
            Connect(h)
            Assert.True(h.WaitFor(Function() w.MaskedTextBoxMMSI.Text <> ""))
            ' The checks below need an unprogrammed MMSI that can still be edited.
            Assert.True(h.Get(Function() w.MaskedTextBoxMMSI.Text = "000000000" AndAlso w.MaskedTextBoxMMSI.Enabled),
                        "The unit must start without an MMSI: stubs/with-unit ... -s mmsi=000000000")
            Dim log As New UnitLog
            ' Seven digits: refused, and the rest of the static data still goes out.
            h.Run(Sub() w.MaskedTextBoxMMSI.Text = "2350999")
            ClickLater(h, w.ButtonUpdateStatic)
            ' The refusal comes first; the update goes on without the MMSI and reports success.
            Assert.Equal("MMSI invalid, please check your entry is 9 digits long", Dismiss(h))
            Assert.Equal("Static data updated", Dismiss(h))
            Assert.True(log.WaitFor(Password, "$PSRT,ALM,0001*44"))
            ' No MMSI sentence may reach the unit for a seven-digit entry.
            Assert.DoesNotContain(log.Lines, Function(l) l.StartsWith("$PSRT,010"))
            ' Nine digits, confirmed in DialogMMSI: programmed after the password.
            h.Run(Sub() w.MaskedTextBoxMMSI.Text = "235099999")
            ClickLater(h, w.ButtonUpdateStatic)
            ' The confirmation is shown in DialogMMSI, and Dismiss clicks its OK.
            Assert.Equal("Is the MMSI 235099999 correct?", Dismiss(h))
            Assert.Equal("Static data updated", Dismiss(h))
            Assert.True(log.WaitFor(Password, "$PSRT,010,,,235099999*09"))
            Reenter(h, w.StaticTab)
            ' Once the unit reports a programmed MMSI, the box is locked.
            Assert.True(h.WaitFor(Function() w.MaskedTextBoxMMSI.Text = "235099999" AndAlso Not w.MaskedTextBoxMMSI.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub CommandsBaudUpdateSendsTheSerWord()
        Using h As New FormHarness
            Dim w = h.Window
            Connect(h)
            Dim log As New UnitLog
            h.Run(Sub() w.TabControl.SelectedTab = w.CommandsTab)
            ' Entering the Commands tab sends these queries, in this order.
            Assert.True(log.WaitFor("$DUAIQ,SER*20", "$DUAIQ,ALM*24", "$DUAIQ,GER*34", "$DUAIQ,STXT*6F"))
            Assert.True(h.WaitFor(Function() w.ComboBoxRS232Baud.Text = "38400" AndAlso w.ComboBoxRS422Baud.Text = "38400"))
            ' RS-232 9600 (code 4) and RS-422 19200 (code 5): 0000 100 100 101 110.
            h.Run(Sub()
                      w.ComboBoxRS232Baud.SelectedIndex = 1
                      w.ComboBoxRS422Baud.SelectedIndex = 2
                      w.ButtonUpdateBaud.PerformClick()
                  End Sub)
            ' The word traces as 0000 100 100 101 110, regrouped 0000 1001 0010 1110, which is hex
            ' 092E.
            Assert.True(log.WaitFor(Password, "$PSRT,SER,,,092E*3F"))
            h.Run(Sub()
                      ' Reset so the values seen after Reenter come from the unit's reply to SER.
                      w.ComboBoxRS232Baud.SelectedIndex = 0
                      w.ComboBoxRS422Baud.SelectedIndex = 0
                  End Sub)
            Reenter(h, w.CommandsTab)
            Assert.True(h.WaitFor(Function() w.ComboBoxRS232Baud.Text = "9600" AndAlso w.ComboBoxRS422Baud.Text = "19200"))
        End Using
    End Sub

    ''' <summary>Connects, then starts the serial log into a new temporary file through its dialog.</summary>
    Private Shared Function StartLog(ByVal h As FormHarness, ByVal name As String) As String
        Dim w = h.Window
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), name)
        ' Deleted first, so the file holds only this run's log.
        IO.File.Delete(path)
        Connect(h)
        h.Run(Sub()
                  w.TabControl.SelectedTab = w.SerialTab
                  w.SaveFileDialogSerial.FileName = path
              End Sub)
        ClickLater(h, w.ButtonStartLogSerial)
        ' The save dialog is confirmed by its Save button.
        h.OtherWindow("Save")
        ' The stop button is enabled once logging has started.
        Assert.True(h.WaitFor(Function() w.ButtonStopLogSerial.Enabled))
        Return path
    End Function

    <Fact>
    Public Sub SerialLogRecordsTheLinesAndPlaysBack()
        Using h As New FormHarness
            Dim w = h.Window
            Dim path = StartLog(h, "proAIS-serial-log.txt")
            ' Waits until an RMC has been received, so the log holds at least one.
            Assert.True(h.WaitFor(Function() w.TextBoxConsole.Text.Contains("$GPRMC"), 15000))
            h.Run(AddressOf w.ButtonStopLogSerial.PerformClick)
            ' Read after stopping, so the footer has been written.
            Dim lines = IO.File.ReadAllLines(path)
            Assert.StartsWith("proAIS Log started ", lines.First)
            Assert.StartsWith("proAIS Log stopped ", lines.Last)
            Assert.Contains(lines, Function(l) l.StartsWith("$GPRMC,"))
            ' The log plays back through File > Open log file.
            h.Run(AddressOf w.ButtonDisconnect.PerformClick)
            h.Run(Sub() w.TextBoxConsole.Clear())
            ' Fifty blank lines keep the playback going while the console and tabs are checked.
            FormMainJobTests.Play(h, "replay", 50, lines)
            Assert.True(h.WaitFor(Function() w.TextBoxConsole.Text.Contains("$GPRMC,") AndAlso w.TabControl.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub ExitStopsTheTimersAndClosesTheLog()
        Using h As New FormHarness
            Dim w = h.Window
            Dim path = StartLog(h, "proAIS-exit-log.txt")
            w.BeginInvoke(New Action(AddressOf w.ExitToolStripMenuItem.PerformClick))
            Assert.True(SpinWait.SpinUntil(Function() w.IsDisposed, 10000))
            ' The timers are read after the window is disposed, so each must have been stopped on
            ' exit.
            Assert.False(w.TimerVesselsUpdate.Enabled Or w.TimerAgeVessels.Enabled Or w.TimerDiagnostics.Enabled)
            ' The log file is closed: it can be opened for writing again.
            IO.File.Open(path, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None).Close()
        End Using
    End Sub

End Class
