Imports System.Linq
Imports System.Reflection

''' <summary>
''' The jobs that need only the window: each test plays a short log through File > Open log file,
''' which feeds every line to the same receive path as live serial data, and looks at the window.
''' </summary>
Public Class FormMainJobTests

    ''' <summary>
    ''' A fixed RMC sentence with status A; the GPS test expects it to show as 50°48.000N,
    ''' 001°06.000W, 5.2kn and 45.0°, and other tests play it first to give a time and position.
    ''' </summary>
    Const RMC As String = "$GPRMC,120000.00,A,5048.0000,N,00106.0000,W,5.2,45.0,151226,,,A*74"
    ''' <summary>
    ''' The channel field of the sentence is A here and B in the next one, so the diagnostics test
    ''' can count one reception per channel.
    ''' </summary>
    Const VDMType1 As String = "!AIVDM,1,1,,A,13P7Db@01sws3V0M4et1hQJt0000,0*58"
    Const VDMType18 As String = "!AIVDM,1,1,,B,B3P7HTP0=wve?87@tmR`kwb5h000,0*5E"
    ''' <summary>
    ''' An own-ship sentence (AIVDO) on channel A; the diagnostics test plays it twice to check
    ''' which transmissions are counted.
    ''' </summary>
    Const OwnTx As String = "!AIVDO,1,1,,A,B3P80v@0=?vgKh7A5`0L;wP5h000,0*15"

    ''' <summary>
    ''' Opens the lines as a log file through the menu and its dialog. Blank lines after them keep
    ''' the playback going (10 a second) while the test looks, since its end resets every tab.
    ''' </summary>
    Friend Shared Sub Play(ByVal h As FormHarness, ByVal name As String, ByVal blanks As Integer, ByVal ParamArray lines() As String)
        ' Each test passes its own name, so each playback gets its own file in the temp folder;
        ' WriteAllLines replaces any file left from an earlier run.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "proAIS-" & name & ".txt")
        ' At ten lines a second, 100 blank lines keep the playback running for about ten more
        ' seconds.
        IO.File.WriteAllLines(path, lines.Concat(Enumerable.Repeat("", blanks)))
        ' The menu handler shows this dialog, so setting its FileName first makes clicking Open
        ' pick up this path.
        h.Run(Sub() h.Window.OpenFileDialogUpdate.FileName = path)
        ' The click opens a modal dialog, so it is posted with BeginInvoke: Invoke would block the
        ' test thread until the dialog closed, and nobody would be left to click Open.
        h.Window.BeginInvoke(New Action(AddressOf h.Window.OpenLogFileToolStripMenuItem.PerformClick))
        ' Finds the file dialog by its Open button and clicks it, which ends the dialog's modal
        ' loop.
        h.OtherWindow("Open")
        ' The handler goes on once the dialog's loop has ended: wait until it opened the file.
        Assert.True(h.WaitFor(Function() h.Field("log_sr") IsNot Nothing))
    End Sub

    <Fact>
    Public Sub StaticDataShowsTheUnitsReplies()
        Using h As New FormHarness
            ' The name reply is padded with @ characters, which must not appear in the name box.
            Play(h, "static", 100, "$PSRT,SRM,01,01,PRINOLO*00", "$AISSD,ABC1234,TEST VESSEL@@@@@@@@@,12,8,3,4,1,0*59",
                 "$PSRT,010,,,235000001*01", "$AIVSD,37,,,,,,,,*61")
            Dim w = h.Window
            ' The vessel type reply is played last, and lines play in order, so once it shows, the
            ' earlier replies have been handled too.
            Assert.True(h.WaitFor(Function() w.ComboBoxVesselType.Text.StartsWith("37 ")))
            ' The dimension boxes are compared after Trim, so any padding left by their masks does
            ' not matter.
            Assert.Equal({"TEST VESSEL", "ABC1234", "235000001", "12", "8", "3", "4"}, h.Get(Function() New String() {
                w.MaskedTextBoxName.Text, w.MaskedTextBoxCallSign.Text, w.MaskedTextBoxMMSI.Text, w.MaskedTextBoxDimA.Text.Trim,
                w.MaskedTextBoxDimB.Text.Trim, w.MaskedTextBoxDimC.Text.Trim, w.MaskedTextBoxDimD.Text.Trim}))
            ' A programmed MMSI is locked; the switch type comes from the SRM reply.
            Assert.False(h.Get(Function() w.MaskedTextBoxMMSI.Enabled))
            ' The SRM reply is the first line played.
            Assert.True(h.Get(Function() w.RadioButtonSWSRM.Checked))
        End Using
    End Sub

    <Fact>
    Public Sub GpsShowsFixSatellitesAndLosesTheFix()
        Using h As New FormHarness
            Play(h, "gps", 150, RMC, "$GPGGA,120000.00,5048.0000,N,00106.0000,W,1,08,1.0,10.0,M,47.0,M,,*48",
                 "$GPGSA,A,3,02,05,12,15,18,21,25,29,,,,,1.8,1.0,1.5*38",
                 "$GPGSV,3,1,10,02,45,120,42,05,30,060,38,12,60,200,45,15,20,300,33*74",
                 "$GPGSV,3,2,10,18,50,090,40,21,10,030,25,25,70,250,47,29,35,180,39*74",
                 "$GPGSV,3,3,10,31,05,330,18,32,15,010,22*72")
            Dim w = h.Window
            ' The test takes 16 points on the bar curve as the sign that all three satellite
            ' sentences have been handled.
            Assert.True(h.WaitFor(Function() w.ZedGraphControlGPS.GraphPane.CurveList(0).Points.Count = 16))
            Assert.Equal({"GPS Locked", "12:00:00", "50°48.000N", "001°06.000W", "5.2kn", "45.0°", "8"}, h.Get(Function() New String() {
                w.LabelGPSFix.Text, w.LabelGPSUTC.Text, w.LabelGPSLat.Text, w.LabelGPSLong.Text, w.LabelGPSSOG.Text, w.LabelGPSCOG.Text,
                w.LabelSVInUseData.Text}))
            ' Bars: satellite id, signal level, and 1 (green) for the ids of the GSA sentence.
            Dim bars = h.Get(Function() w.ZedGraphControlGPS.GraphPane.CurveList(0).Points)
            ' The first GSV entry "02,45,120,42" gives id 2 and signal 42, and Z is 1 because 02
            ' is in the GSA list; index 8 is satellite 31, the ninth in GSV order, with signal 18
            ' and Z 0 because 31 is not in that list.
            Assert.Equal({2.0, 42.0, 1.0}, {bars(0).X, bars(0).Y, bars(0).Z})
            Assert.Equal({31.0, 18.0, 0.0}, {bars(8).X, bars(8).Y, bars(8).Z})
            ' No valid RMC for the lock timer's interval (10 s, shortened here) gives "No Fix".
            h.Run(Sub() w.TimerGPSLock.Interval = 300)
            Assert.True(h.WaitFor(Function() w.LabelSVInUseData.Text = "No Fix"))
            Assert.Equal("No Fix", h.Get(Function() w.LabelGPSLat.Text))
            ' The 150 blank lines keep the playback running, so losing the fix happens while still
            ' in playback mode.
            Assert.True(h.Get(Function() w.LabelPlayBackMode.Visible))
        End Using
    End Sub

    <Fact>
    Public Sub DiagnosticsShowAlarmsVersionsReadingsAndCounts()
        Using h As New FormHarness
            ' Ten blank lines are about one second of playback, long enough for both alarms to be
            ' seen in the list before the clearing sentence arrives.
            Dim pause = Enumerable.Repeat("", 10).ToArray
            ' The first two ALR sentences have status A, so both alarms are listed; the one after
            ' the pause repeats alarm 026 with status V, which removes it.
            Play(h, "diag", 100, New String() {"$PSRT,SWF,1.2.6,05*5B", "$PSRT,SNO,AB12345678*5C", "$PSRT,TXS,0001*5B",
                 "$PSRT,ADC,0120,0010,0045,0047,0256,0213,0168*4D", "$PSRT,LED,03*4B", OwnTx, "$PSRT,LED,01*49", OwnTx, VDMType1, VDMType18,
                 "$AIALR,120000.00,026,A,V,Position sensor fault*30", "$AIALR,120000.00,057,A,V,12V Power supply fault*20"}.Concat(pause).Concat(
                 {"$AIALR,120001.00,026,V,V,Position sensor fault*26"}).ToArray)
            Dim w = h.Window
            Assert.True(h.WaitFor(Function() w.ListBoxAlarms.Items.Count = 2))
            ' The list first reaches two entries and then drops to one, so the waits must come in
            ' this order.
            Assert.True(h.WaitFor(Function() w.ListBoxAlarms.Items.Count = 1))
            Assert.Equal("12V Power supply fault", h.Get(Function() CStr(w.ListBoxAlarms.Items(0))))
            ' Expected values: "05" shows as 5, the serial number loses its first two characters,
            ' ADC fields 3 and 4 are the two RSSI values, fields 1 and 2 forward and reverse
            ' power, and the last three the 12 V, 6 V and 3.3 V readings.
            Assert.Equal({"1.2.6", "5", "12345678", "12.01 V", "5.99 V", "3.30 V", "45", "47", "120", "10", "Disabled",
                          "Waiting for first transmission or GPS fix"}, h.Get(Function() New String() {
                w.LabelMainSWVer.Text, w.LabelFPGAVer.Text, w.LabelSerNo.Text, w.Label12VPSU.Text, w.Label6VPSU.Text, w.Label3V3PSU.Text,
                w.LabelRSSIRx1.Text, w.LabelRSSIRx2.Text, w.LabelTXFwdPwr.Text, w.LabelTxRevPwr.Text, w.LabelTxStatus.Text,
                w.LabelTxStatusReason.Text}))
            ' Revision 6 shows the TX status group.
            h.Run(Sub() w.TabControl.SelectedTab = w.DiagnosticsTab)
            Assert.True(h.Get(Function() w.GroupBoxTxStatus.Visible))
            ' One reception per channel; of the two own transmissions only the one after the LED
            ' reply without TX timeout counts. Reset clears the counts.
            Dim stats = h.Field("CurrentStatistics")
            Assert.Equal({1, 1, 1, 0}, {"NumRXA", "NumRXB", "NumTXA", "NumTXB"}.Select(Function(n) CInt(h.Field(n, stats))).ToArray)
            h.Run(Sub() w.ButtonRstStats.PerformClick())
            ' The object is read again after the reset, so the check does not depend on the old
            ' object being cleared in place.
            stats = h.Field("CurrentStatistics")
            Assert.Equal({0, 0, 0, 0}, {"NumRXA", "NumRXB", "NumTXA", "NumTXB"}.Select(Function(n) CInt(h.Field(n, stats))).ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub OtherVesselsAreListedWithDistanceAndSortByColumn()
        Using h As New FormHarness
            Dim w = h.Window
            h.Run(Sub()
                      ' A 200 ms refresh lets the half-second sleeps below span more than one
                      ' refresh of the list.
                      w.TimerVesselsUpdate.Interval = 200
                      w.TabControl.SelectedTab = w.OtherTab
                  End Sub)
            ' The two-part sentence shares message id 1 and comes as fragments 1 and 2; the rows
            ' show the names, call signs and vendor text these sentences add.
            Play(h, "vessels", 100, RMC, VDMType1, "!AIVDM,2,1,1,B,53P7Db@2;=`0l48?400pu9@PE8r1=@5800000016?0N:<7<BNEDkmE20CD53,0*7B",
                 "!AIVDM,2,2,1,B,kP000000000,2*1D", VDMType18, "!AIVDM,1,1,,A,H3P7HTQ<D6098DE`D0000000000,2*2F",
                 "!AIVDM,1,1,,A,H3P7HTTTHIJijklj234k00104224,0*5C")
            ' The rows are read again on every call, each as its column texts joined by "|".
            Dim rows = Function() h.Get(Function() w.ListViewDblBufferOther.Items.Cast(Of ListViewItem).Select(
                Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToArray)
            ' The vendor text of the second vessel is the last value filled in, so the test waits
            ' for it before comparing whole rows.
            Assert.True(h.WaitFor(Function() rows().Length = 2 AndAlso rows()(1).EndsWith("XYZ1234")))
            ' The distance column (0.97 and 1.45) is measured from the position of the RMC played
            ' first.
            Assert.Equal({"235001001|NORTHERN STAR|MABC1|12.3|45|50°48.6000N|001°04.8000W|0.97|A|",
                          "235002002|SEA BREEZE|2BCD3|5.5|270|50°47.1000N|001°07.8000W|1.45|B|XYZ1234"}, rows())
            ' Clicking SOG sorts by its value ascending, a second click descending, and the order
            ' holds over the next refreshes.
            Dim clickSOG = Sub() h.CallMethod(w.ListViewDblBufferOther, "OnColumnClick", New ColumnClickEventArgs(3))
            ' Column 3 is SOG: ascending puts 5.5 (235002002) before 12.3 (235001001), and the
            ' second click reverses this.
            clickSOG()
            Assert.StartsWith("235002002", rows()(0))
            clickSOG()
            Assert.StartsWith("235001001", rows()(0))
            ' Waits through more than one refresh to show that refreshing keeps the chosen order.
            Threading.Thread.Sleep(500)
            Assert.StartsWith("235001001", rows()(0))
            ' The vendor column is text, blank for class A: blank sorts first, and last on the second click.
            Dim clickVendor = Sub() h.CallMethod(w.ListViewDblBufferOther, "OnColumnClick", New ColumnClickEventArgs(9))
            ' Column 9 is the vendor: the class A row is blank there, so an ascending sort puts
            ' 235001001 first.
            clickVendor()
            Threading.Thread.Sleep(500)
            Assert.StartsWith("235001001", rows()(0))
            clickVendor()
            Threading.Thread.Sleep(500)
            Assert.StartsWith("235002002", rows()(0))
            Dim sorter = h.Get(Function() w.ListViewDblBufferOther.ListViewItemSorter)
            Dim items = h.Get(Function() w.ListViewDblBufferOther.Items.Cast(Of ListViewItem).ToArray)
            ' After the second vendor click the list is descending: 235002002 is first, and the
            ' sorter orders it before 235001001 both ways round.
            Assert.Equal({-1, 1}, {sorter.Compare(items(0), items(1)), sorter.Compare(items(1), items(0))})
        End Using
    End Sub

    <Fact>
    Public Sub UpdateFileOfOneLineIsReportedInvalid()
        Using h As New FormHarness
            Dim w = h.Window
            Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "proAIS-one-line.hex")
            ' The file holds only an Intel HEX end-of-file record, one line.
            IO.File.WriteAllLines(path, {":00000001FF"})
            h.Run(Sub() w.OpenFileDialogUpdate.FileName = path)
            Dim failure As Exception = Nothing
            ' The click shows a file dialog, so it is posted; any exception from the handler is
            ' kept in failure and reported by the test instead of being raised on the UI thread.
            w.BeginInvoke(New Action(Sub()
                                         Try
                                             ' The Update tab is hidden at start, so the button is clicked in code.
                                             h.CallMethod(w.ButtonUpdateFile, "OnClick", EventArgs.Empty)
                                         Catch ex As Exception
                                             failure = ex
                                         End Try
                                     End Sub))
            h.OtherWindow("Open")
            ' Or evaluates both sides, so the wait also ends if the handler threw before it could
            ' set the message.
            Assert.True(h.WaitFor(Function() w.LabelUpdateMsg.Text.StartsWith("Invalid update file") Or failure IsNot Nothing))
            Assert.Null(failure)
            ' An invalid file must leave the start button disabled.
            Assert.False(h.Get(Function() w.ButtonStartUpdate.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub BinaryMessagesGetARowEach()
        Using h As New FormHarness
            Play(h, "binary", 100, RMC, "!AIVDM,1,1,,A,83P7Db@rjP4SAFN9bh,4*7D", "!AIVDM,1,1,,B,<3P7Db@p20?T@<51C5P;55@P3<51B,0*0E",
                 "!AIVDM,1,1,,A,>3P7HTQ<D=E8U@F0@UHTpN0u1<,2*27")
            Dim w = h.Window
            Assert.True(h.WaitFor(Function() w.ListViewDblBufferMsg.Items.Count = 3))
            ' One row per binary message: time from the RMC, sender MMSI, message kind and text.
            Assert.Equal({"12:00:00|235001001|Broadcast Data|0123456789AB", "12:00:00|235001001|Addressed SRM|PLEASE KEEP CLEAR",
                          "12:00:00|235002002|Broadcast SRM|SECURITE DIVING OPS"},
                         h.Get(Function() w.ListViewDblBufferMsg.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|",
                             i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))).ToArray))
        End Using
    End Sub

    <Fact>
    Public Sub PlaybackOfASerialLogStartsAndEnds()
        Using h As New FormHarness
            ' As Start log writes it: a header, each line with an extra CR, a footer.
            Play(h, "playback", 0, "proAIS Log started 15/12/2026 12:00:00", "", "$PSRT,010,,,235000001*01" & vbCr, RMC & vbCr,
                 "$AISSD,ABC1234,TEST VESSEL@@@@@@@@@,12,8,3,4,1,0*59" & vbCr, String.Join(vbCr & vbLf, Enumerable.Repeat(RMC & vbCr, 30)),
                 "", "proAIS Log stopped 15/12/2026 12:00:05")
            Dim w = h.Window
            ' During playback the controls that would send to a unit, connect or open another log
            ' are disabled.
            Assert.Equal({True, False, False, False, False}, h.Get(Function() New Boolean() {w.LabelPlayBackMode.Visible, w.ButtonConnect.Enabled,
                w.ButtonSerialSend.Enabled, w.ButtonUpdateStatic.Enabled, w.OpenLogFileToolStripMenuItem.Enabled}))
            Assert.Equal({"Close file", "File input"}, h.Get(Function() New String() {w.ButtonDisconnect.Text, w.ToolStripStatusLabelBaud.Text}))
            ' With no blank lines added the file ends soon, so the test waits for the tabs and the
            ' played name before the end resets them.
            Assert.True(h.WaitFor(Function() w.TabControl.Enabled AndAlso w.MaskedTextBoxName.Text = "TEST VESSEL"))
            Assert.Equal("Connected", h.Get(Function() w.ConnectionStatusLabel.Text))
            ' The end of the file returns to the disconnected state.
            Assert.True(h.WaitFor(Function() Not w.LabelPlayBackMode.Visible))
            ' The end of playback also clears data that came from the file, such as the name.
            Assert.Equal({"Disconnected", "Disconnect", ""}, h.Get(Function() New String() {w.ConnectionStatusLabel.Text, w.ButtonDisconnect.Text,
                w.MaskedTextBoxName.Text}))
            Assert.Equal({False, True, True, False}, h.Get(Function() New Boolean() {w.TabControl.Enabled, w.ButtonConnect.Enabled,
                w.OpenLogFileToolStripMenuItem.Enabled, CBool(h.Field("FileReadMode"))}))
        End Using
    End Sub

    <Fact>
    Public Sub ShortPlaybackEndsWithoutLookingForAUnit()
        Using h As New FormHarness
            Dim w = h.Window
            ' Ends within a second, before the first tick of the wait for the unit's MMSI.
            Play(h, "short", 0, "proAIS Log started 15/12/2026 12:00:00", "", RMC & vbCr, RMC & vbCr, RMC & vbCr, RMC & vbCr, RMC & vbCr,
                 "", "proAIS Log stopped 15/12/2026 12:00:01")
            Assert.True(h.WaitFor(Function() Not w.LabelPlayBackMode.Visible))
            ' Long enough for any wait for a unit started by this playback to show a message box.
            Threading.Thread.Sleep(8000)
            ' Only the main window may be visible, and it must show Disconnected.
            Assert.Equal({"Disconnected"}, h.Get(Function() (From f In Application.OpenForms.Cast(Of Form)() Where f.Visible
                                                             Select If(f Is w, w.ConnectionStatusLabel.Text, f.Text)).ToArray))
        End Using
    End Sub

    <Fact>
    Public Sub ExitWithoutAUnitEndsTheProgram()
        Using h As New FormHarness
            ' Posted with BeginInvoke, since the handler disposes the window and Invoke would wait
            ' on it.
            h.Window.BeginInvoke(New Action(AddressOf h.Window.ExitToolStripMenuItem.PerformClick))
            ' Polled from the test thread, because Invoke cannot be used on a disposed window.
            Assert.True(Threading.SpinWait.SpinUntil(Function() h.Window.IsDisposed, 10000))
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTitleVersionAndCopyright()
        Using h As New FormHarness
            h.Run(Sub() h.Window.AboutToolStripMenuItem.PerformClick())
            ' Without a button text, OtherWindow returns the first other visible window and clicks
            ' nothing.
            Dim about = CType(h.OtherWindow(), SplashScreen1)
            Dim asm = GetType(FormMain).Assembly
            Assert.Equal({asm.GetCustomAttribute(Of AssemblyTitleAttribute).Title, "Version " & asm.GetName.Version.ToString,
                          asm.GetCustomAttribute(Of AssemblyCopyrightAttribute).Copyright},
                         h.Get(Function() New String() {about.ApplicationTitle.Text, about.Version.Text, about.Copyright.Text}))
            Assert.True(h.Get(Function() about.Visible))
            ' Closed explicitly so that no window but FormMain is left when the harness closes.
            h.Run(AddressOf about.Close)
        End Using
    End Sub

    <Fact>
    Public Sub PauseHoldsConsoleLinesBackAndPlayShowsThem()
        Using h As New FormHarness
            Dim w = h.Window
            ' Forty blank lines are about four seconds between the RMC and the two AIS sentences,
            ' time to pause before they arrive.
            Play(h, "pause", 100, {RMC}.Concat(Enumerable.Repeat("", 40)).Concat({VDMType1, OwnTx}).ToArray)
            ' The tabs are enabled once the playback counts as connected.
            Assert.True(h.WaitFor(Function() w.TabControl.Enabled))
            h.Run(Sub()
                      w.TabControl.SelectedTab = w.SerialTab
                      w.ButtonPause.PerformClick()
                      ' Clearing after pausing removes what came earlier, so any text that appears
                      ' later could only come from the paused buffer.
                      w.TextBoxConsole.Clear()
                  End Sub)
            ' OwnTx is played last, so once it is buffered both sentences have been held back.
            Assert.True(h.WaitFor(Function() CType(h.Field("SerialTextBuffer"), ArrayList).Contains(OwnTx)))
            Assert.Equal("", h.Get(Function() w.TextBoxConsole.Text))
            h.Run(AddressOf w.ButtonPause.PerformClick)
            ' Single-part own-ship sentences are indented.
            Assert.Contains(VDMType1 & vbCrLf & "    " & OwnTx & vbCrLf, h.Get(Function() w.TextBoxConsole.Text))
        End Using
    End Sub

    <Fact>
    Public Sub BeepChoiceIsShownAtStartAndKept()
        ' Clicking the menu item saves the setting, so the value at start is restored in Finally
        ' for later runs.
        Dim before As Boolean = proAIS.My.Settings.BeepOnTxEnabled
        Try
            Using h As New FormHarness
                Dim w = h.Window
                Assert.Equal(before, h.Get(Function() w.BeepOnAISTransmissionToolStripMenuItem.Checked))
                h.Run(AddressOf w.BeepOnAISTransmissionToolStripMenuItem.PerformClick)
                ' Saved at once: a new settings instance reads the choice back.
                Assert.Equal(Not before, New proAIS.My.MySettings().BeepOnTxEnabled)
            End Using
        Finally
            proAIS.My.Settings.BeepOnTxEnabled = before
            proAIS.My.Settings.Save()
        End Try
    End Sub

End Class
