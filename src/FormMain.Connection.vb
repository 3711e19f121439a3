Imports System.IO.Ports
Imports System.String
Imports System.Threading
Imports ZedGraph

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Public Sub ConfigureAppVersion(ByVal VersionVariant As Integer, ByVal VersionMajor As Integer, ByVal VersionRev As Integer, ByVal VersionDev As Integer, ByVal VersionFPGA As Integer)


        ' Of the parameters, only VersionRev is read; the displayed version comes from
        ' CurrentVersionInfo.
        If VersionRev < 1 Then

            'Disable any functions that are not available in the 'old' version
            RadioButtonToggleTX.Enabled = False
            GroupBoxCmdTx.Enabled = False
            GroupBoxCmdSRM.Enabled = False
            ' Only ever hidden here; the Else branch does not show it again.
            ButtonGPSGetVer.Visible = False

        Else
            'Enable all functions
            RadioButtonToggleTX.Enabled = True
            GroupBoxCmdTx.Enabled = True
            GroupBoxCmdSRM.Enabled = True

        End If

        If VersionRev < 2 Then
            GroupBoxBaud.Enabled = False
        Else
            GroupBoxBaud.Enabled = True
        End If

        ' From revision 4 the LED group depends on the unit type: an SRM has it disabled.
        If VersionRev >= 4 Then
            'Disable LED functions for SRM's
            If CurrentStaticData.SRMConfig = SRMType.SRM Then

                GroupBoxLEDFn.Enabled = False
            Else
                GroupBoxLEDFn.Enabled = True
            End If

            GroupBoxALM_OPT.Enabled = True

        Else
            GroupBoxLEDFn.Enabled = False
            GroupBoxALM_OPT.Enabled = False
        End If

        ' Revisions 5 and 6 only make these visible; nothing in this method hides them again.
        If VersionRev >= 5 Then
            GroupBoxGPSRate.Visible = True
        End If

        If VersionRev >= 6 Then
            GroupBoxTxStatus.Visible = True
            RadioButtonGPSOff.Visible = True
        End If

        LabelFPGAVer.Text = CurrentVersionInfo.FPGAVer
        ' Compared as text, so only exactly "0" drops the dev part. The order shown is
        ' major.variant.rev[.dev].
        If CurrentVersionInfo.AISSWVerDev = "0" Then
            'only display version without dev if = 0
            LabelMainSWVer.Text = CurrentVersionInfo.AISSWVerMaj & "." & CurrentVersionInfo.AISSWVariant & "." & CurrentVersionInfo.AISSWVerRev
        Else
            LabelMainSWVer.Text = CurrentVersionInfo.AISSWVerMaj & "." & CurrentVersionInfo.AISSWVariant & "." & CurrentVersionInfo.AISSWVerRev & "." & CurrentVersionInfo.AISSWVerDev
        End If


    End Sub

    Private Sub ComboBoxCOMPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxCOMPort.SelectedIndexChanged
        SelectedComPort = ComboBoxCOMPort.Text

    End Sub

    'Connect to the selected serial port
    Private Sub ButtonConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonConnect.Click


        ' Entries containing "in use" are never opened.
        If SelectedComPort = "" Or SelectedComPort.Contains("in use") Then

            'don't try to connect if no COM port selected
            Exit Sub
        End If

        'set serial port
        SerialPort1.PortName = SelectedComPort
        'set baud rate to bootloader
        SerialPort1.BaudRate = BOOTLOADER_BAUD_RATE
        'try to open the port. Inform the user if it failed
        Try
            SerialPort1.Open()
            SerialPort1.DtrEnable = True
            ' ReadTimeout of 200 ms is what makes ReadLine throw on a partial or wrong-rate line,
            ' which drives the baud cycling in SerialPort1_DataReceived.
            SerialPort1.ReadTimeout = 200
            SerialPort1.WriteTimeout = 1000


        Catch ex As Exception
            MessageBox.Show("Can not open " + SelectedComPort, "proAIS", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End Try
        ButtonDisconnect.Enabled = True
        ButtonConnect.Enabled = False
        ComboBoxCOMPort.Enabled = False
        ' Shows the bootloader rate for now; HandleSerialRx updates it for every line once baud
        ' detection changes it.
        ToolStripStatusLabelBaud.Text = SerialPort1.BaudRate & " Baud"
        ConnectionStatusLabel.Text = "Connecting...."
        Text = "proAIS - " & SelectedComPort

        ToolStripProgressBarConnection.Visible = True
        ToolStripProgressBarConnection.Style = ProgressBarStyle.Marquee
        ' Runs until ParseNMEAString sees a valid sentence, or gives up in
        ' TimerConnectionTimeout_Elapsed.
        ConnectCount = 0
        TimerConnectionTimeout.Enabled = True
        OpenLogFileToolStripMenuItem.Enabled = False


    End Sub


    Private Sub ButtonDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDisconnect.Click

        If FileReadMode Then

            TimerFileRead.Enabled = False
            FileDisconnect()
            FileReadMode = False

        Else
            SerialDisconnect()

        End If


    End Sub

    Public Sub SerialDisconnect()

        'Close the serial port
        Try

            ' If Close fails, the error is shown and the screen reset below still runs.
            SerialPort1.Close()
            ' Processes UI messages already queued, including lines posted by BeginInvoke, before
            ' the tabs are reinitialised.
            Application.DoEvents()
            Threading.Thread.Sleep(250)

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


        'disable the tabs
        TabControl.SelectedTab = StaticTab
        TabControl.Enabled = False


        ButtonDisconnect.Enabled = False
        ButtonConnect.Enabled = True
        ComboBoxCOMPort.Enabled = True
        HasConnected = False

        ToolStripProgressBarConnection.Visible = False
        TimerConnectionTimeout.Enabled = False
        TimerStartup.Enabled = False

        ConnectionStatusLabel.Text = "Disconnected"
        Me.Text = "proAIS"

        If SerialLogState Then
            StopSerialLog()
        End If

        OpenLogFileToolStripMenuItem.Enabled = True

        'reinitialise the screens

        initStaticTab()
        initSerialTab()
        initGPSTab()
        initDiagTab()
        initUpdateTab()
        initOtherVesselsTab()

    End Sub

    Public Sub FileDisconnect()


        TimerFileRead.Enabled = False
        TimerStartup.Enabled = False


        ' Reached only when FileReadMode is set, through ButtonDisconnect_Click.
        log_sr.Close()

        ButtonDisconnect.Text = "Disconnect"
        OpenLogFileToolStripMenuItem.Enabled = True
        'disable the tabs
        TabControl.SelectedTab = StaticTab
        TabControl.Enabled = False

        ButtonDisconnect.Enabled = False
        ButtonConnect.Enabled = True
        ComboBoxCOMPort.Enabled = True
        HasConnected = False

        ToolStripProgressBarConnection.Visible = False
        TimerConnectionTimeout.Enabled = False

        ConnectionStatusLabel.Text = "Disconnected"
        Me.Text = "proAIS"

        If SerialLogState Then
            StopSerialLog()
        End If


        LabelPlayBackMode.Visible = False

        ' Re-enabled whatever the firmware revision; ConfigureAppVersion is what limits these
        ' groups by revision.
        GroupBoxBaud.Enabled = True
        GroupBoxCmdTx.Enabled = True
        GroupBoxGPSRate.Enabled = True
        GroupBoxALM_OPT.Enabled = True
        GroupBoxCmdSRM.Enabled = True
        ButtonUpdateFile.Enabled = True
        ButtonSerialSend.Enabled = True
        ButtonUpdateStatic.Enabled = True
        ButtonGPSGetVer.Enabled = True

        'reinitialise the screens

        initStaticTab()
        initSerialTab()
        initGPSTab()
        initDiagTab()
        initUpdateTab()
        initOtherVesselsTab()

    End Sub

    'Get a line from the serial port
    Private Sub SerialPort1_DataReceived(ByVal sender As System.Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        ' Static, so it survives between events and holds the next index into BaudRates. Each
        ' failed ReadLine (timeout or garbled line) switches to BaudRates(AutoBaud) and then steps
        ' on, wrapping to 0 after the last entry, so repeated failures cycle through every rate.
        Static AutoBaud As Integer = 0
        Dim SerialData As String = Nothing


        'read a line
        Try
            SerialData = SerialPort1.ReadLine
        Catch ex As Exception
            SerialPort1.DiscardInBuffer()
            If AllowBaudDetect Then
                SerialPort1.BaudRate = BaudRates(AutoBaud)
                If AutoBaud < BaudRates.Length - 1 Then
                    AutoBaud = AutoBaud + 1
                Else
                    AutoBaud = 0
                End If
            End If

        End Try


        Try
            ' DataReceived runs on a worker thread, so the line is posted to the UI thread without
            ' waiting. After a failed read SerialData is still Nothing and is posted anyway;
            ' SerialTextUpdate and ParseNMEAString both skip Nothing.
            BeginInvoke(New RxDataHandler(AddressOf HandleSerialRx), SerialData)
        Catch ex As Exception
            SerialData = ""
        End Try

    End Sub

    Private Sub HandleSerialRx(ByVal IncomingData As String)
        'data line recieved from serial port
        'handle the data then send it to other parts of the application

        'print this data to the terminal form

        If FileReadMode = False Then
            ToolStripStatusLabelBaud.Text = SerialPort1.BaudRate & " Baud"
        Else
            ToolStripStatusLabelBaud.Text = "File input"
            'playback from file mode
        End If

        If TextBoxConsole.Created Then
            If SerialPauseState = PauseState.Play Then
                SerialTextUpdate(IncomingData)
                ' The paused backlog is discarded once live lines resume.
                SerialTextBuffer.Clear()

            Else
                SerialTextBuffer.Add(IncomingData)
            End If
        End If

        If SerialLogState Then
            ' WriteLine adds its own terminator, so each logged line ends with an extra CR before
            ' it.
            serialLogStreamWriter.WriteLine(IncomingData & ControlChars.Cr)
        End If

        'parse data for the various tabs
        ParseNMEAString(IncomingData)


    End Sub

    Public Function SendCommand(ByVal command As String) As Boolean
        'Sends a command string to the serial port

        If SerialPort1.IsOpen Then

            ' WriteLine appends NewLine itself, so each command goes out followed by NewLine
            ' twice.
            SerialPort1.WriteLine(command & SerialPort1.NewLine)

            Return True
        Else
            Return False
        End If


    End Function

    Private Sub SerialTextUpdate(ByVal NewData As String)
        'updates the terminal window append NewData
        If NewData IsNot Nothing Then
            ' Single-part own-ship sentences are indented four spaces to set them apart in the
            ' console.
            If NewData.StartsWith("!AIVDO,1,1,,A,") Or NewData.StartsWith("!AIVDO,1,1,,B,") Then
                NewData = "    " & NewData
            End If

            TextBoxConsole.AppendText(NewData & vbCrLf)
        End If
    End Sub

    Private Sub ButtonSerialSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSerialSend.Click
        'send the command line
        Dim aLine As String
        For Each aLine In TextBoxSerialEntry.Lines
            If CheckBoxAddChkSum.Checked Then
                aLine = aLine & "*" & CalcNMEAChkSum(aLine)
            End If

            SendCommand(aLine)
        Next

    End Sub

    Private Sub TimerConnectionTimeout_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerConnectionTimeout.Elapsed
        'no response from application
        ConnectCount = ConnectCount + 1


        ' After more than 10 ticks without a valid sentence the connection is abandoned. The count
        ' is cleared so the next attempt starts from 0.
        If ConnectCount > 10 Then
            TimerConnectionTimeout.Enabled = False
            MessageBox.Show("No unit detected on " & SelectedComPort & ". " & "Please check power and data connections")
            SerialDisconnect()
            ConnectCount = 0

        Else

            ' Kept enabled so that each tick asks the unit for its static data again.
            TimerConnectionTimeout.Enabled = True

            GetStaticData()

        End If

    End Sub


    Private Sub ButtonPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPause.Click

        If SerialPauseState = PauseState.Play Then


            ButtonPause.Image = My.Resources.Play
            SerialPauseState = PauseState.Pause

        Else
            ButtonPause.Image = My.Resources.Pause
            SerialPauseState = PauseState.Play

            'update from the buffer
            Dim aString As Object
            ' The buffer is not cleared here; the next line received in play state clears it.
            For Each aString In SerialTextBuffer

                SerialTextUpdate(aString)
            Next


        End If


    End Sub


#Region "GPS ZedGraph Functions"
    Private Sub GPSChartInit(ByVal z1 As ZedGraphControl)
        'Init the GPS sat chart

        ' get a reference to the GraphPane
        Dim myPane As GraphPane = z1.GraphPane

        ' Set the Titles
        myPane.Title.Text = "GPS Satellite Signal Levels"
        myPane.XAxis.Title.Text = "Satellite ID"
        myPane.YAxis.Title.Text = "C/No [dBHz]"

        myPane.Border.Color = Drawing.Color.Gray

        ' Make sure it has a fixed axis size...
        myPane.XAxis.Scale.Min = 0
        ' With 16 bars at positions 1 to 16, the range 0 to 17 leaves a gap at each end.
        myPane.XAxis.Scale.Max = 17
        myPane.YAxis.Scale.Min = 0
        myPane.YAxis.Scale.Max = 60

        myPane.IsFontsScaled = False

        myPane.XAxis.MajorTic.IsBetweenLabels = True

        'set the tic steps to 1 (for some reason they are automatically scaling)
        myPane.XAxis.Scale.MajorStep = 1
        myPane.XAxis.Scale.MinorStep = 1

        'Display horizontal grid
        myPane.YAxis.MajorGrid.IsVisible = True
        myPane.Legend.IsVisible = False

        ' Specify an ordinal X Axis
        myPane.XAxis.Type = AxisType.LinearAsOrdinal

        'add a new bar plot to the GPS tab
        Dim myCurve As BarItem = myPane.AddBar("", GPSList, Drawing.Color.Blue)
        'set the bar fill colours
        myCurve.Bar.Fill = New Fill(Drawing.Color.Blue, Drawing.Color.Green)
        ' GradientByZ colours each bar from its Z value: 0 gives blue, 1 gives green.
        myCurve.Bar.Fill.Type = FillType.GradientByZ
        myCurve.Bar.Fill.RangeMin = 0
        myCurve.Bar.Fill.RangeMax = 1

        'Not sure if this is working
        myPane.BarSettings.MinBarGap = 0.25F
        myPane.BarSettings.MinClusterGap = 0.25F

        'Chart area not filled
        myPane.Chart.Fill.IsVisible = False

        ' Tell ZedGraph to refigure the
        ' axes since the data have changed
        z1.AxisChange()


    End Sub

    Private Sub GPSDiagOn()
        ' send commands to turn diag on display
        If SerialPort1.IsOpen Then


            SendCommand("$PSRT,012,,,(--QuaRk--)*4B")
            SendCommand("$PSRT,GPSDATA,,,1*60")
            'turn on SV in use and visible on diag display
            LabelSVInUse.Visible = True
            LabelSVInView.Visible = True
            LabelSVInUseData.Visible = True
            LabelSVInViewData.Visible = True
        End If

    End Sub

    Private Sub GPSDiagOff()
        ' send commands to turn diag off display
        If SerialPort1.IsOpen Then

            SendCommand("$PSRT,012,,,(--QuaRk--)*4B")
            SendCommand("$PSRT,GPSDATA,,,0*61")
            'turn off SV in use and visible on diag display
            LabelSVInUse.Visible = False
            LabelSVInView.Visible = False
            LabelSVInUseData.Visible = False
            LabelSVInViewData.Visible = False

        End If
    End Sub

#End Region

    Private Sub ParseGPSString(ByVal GPSSentence() As String)
        'parses GPS strings and updates the GPS Diag tab

        Dim NumGSVMessages, i, idx, GSVMessageNumber, NumRecords As Integer
        Dim x1, y1, z1 As Double

        'check sentence type
        Select Case GPSSentence(0)
            Case "$GPRMC", "$GNRMC" 'most modules send both of these address so I don't have to change all of the strings!
                'UTC time, lat, long, DOG, COG
                If GPSSentence(2) = "A" Then


                    'update the label to blue text
                    LabelGPSFix.Text = "GPS Locked"
                    'green LED on
                    UpdateDiagStatus(DiagState.GPS_OK)

                    'timeout after 10 s and set to 'bad' state
                    'reset timer
                    TimerGPSLock.Enabled = False
                    ' Disabling and re-enabling restarts the 10 s countdown, so "No Fix" shows
                    ' only after 10 s with no valid RMC.
                    TimerGPSLock.Interval = 10000
                    TimerGPSLock.Enabled = True

                    'set fix
                    CurrentGPSFixData.Fixed = True

                    'update GPS data
                    CurrentGPSFixData.UTC = Mid(GPSSentence(1), 1, 2) & ":" & Mid(GPSSentence(1), 3, 2) & ":" & Mid(GPSSentence(1), 5, 2)
                    CurrentGPSFixData.Latitude = Mid(GPSSentence(3), 1, 2) & ChrW(176) & Mid(GPSSentence(3), 3, 6) & GPSSentence(4)
                    CurrentGPSFixData.Longitude = Mid(GPSSentence(5), 1, 3) & ChrW(176) & Mid(GPSSentence(5), 4, 6) & GPSSentence(6)

                    'sometimes this dosn't display when parked/idle - so catch

                    If GPSSentence(8) = "" Then

                        CurrentGPSFixData.COG = "NA"
                    Else
                        CurrentGPSFixData.COG = GPSSentence(8) & ChrW(176)
                    End If

                    CurrentGPSFixData.SOG = GPSSentence(7) & "kn"

                    'also need to convert to a decimal
                    CurrentGPSFixData.DecimalLat = Val(Mid(GPSSentence(3), 1, 2)) + (Val(Mid(GPSSentence(3), 3, 6)) / 60)

                    'calculate decimal degrees
                    CurrentGPSFixData.DecimalLat = Math.Round(CurrentGPSFixData.DecimalLat, 5)
                    ' South and west are negative in the decimal values.
                    If GPSSentence(4) = "S" Then
                        CurrentGPSFixData.DecimalLat = CurrentGPSFixData.DecimalLat * -1
                    End If
                    CurrentGPSFixData.DecimalLong = Val(Mid(GPSSentence(5), 1, 3)) + (Val(Mid(GPSSentence(5), 4, 6)) / 60)
                    CurrentGPSFixData.DecimalLong = Math.Round(CurrentGPSFixData.DecimalLong, 5)
                    If GPSSentence(6) = "W" Then
                        CurrentGPSFixData.DecimalLong = CurrentGPSFixData.DecimalLong * -1
                    End If


                    'refresh the status tab

                    LabelGPSUTC.Text = CurrentGPSFixData.UTC
                    LabelGPSLat.Text = CurrentGPSFixData.Latitude
                    LabelGPSLong.Text = CurrentGPSFixData.Longitude
                    LabelGPSSOG.Text = CurrentGPSFixData.SOG
                    LabelGPSCOG.Text = CurrentGPSFixData.COG


                End If

            Case "$GPGSV"
                'Satellites in view for G type satellites
                ' Update the GPS diag - satellites in view and Signal levels
                NumGSVMessages = Val(GPSSentence(1))

                'message number
                GSVMessageNumber = Val(GPSSentence(2))

                'On first visit 
                If GSVMessageNumber = 1 Then
                    'reset to "no data"
                    For i = 0 To 16
                        CurrentGSVData(i).SVcno = 0
                        CurrentGSVData(i).SVid = 0
                    Next
                End If

                'get number of SV in view
                NumSVInView = Val(GPSSentence(3))

                'update GPS sat list
                ' $GPGSV sentences provide elevation, sat id, and cno for each
                ' Four SV per message

                'if final message ... need to calc number of final records.
                'could be from 0 ti 3

                If GSVMessageNumber = NumGSVMessages Then

                    'this is the final message - calculate number of records
                    idx = NumGSVMessages * 4

                    ' Only the last message can be short. For example, 10 in view over 3 messages
                    ' gives 3 * 4 - 10 = 2 spare slots, so 4 - 2 = 2 records. An exact multiple of
                    ' 4 gives 4.
                    idx = idx - NumSVInView

                    NumRecords = 4 - idx

                Else
                    'only need to do this for the final message

                    NumRecords = 4

                End If

                For i = 0 To NumRecords - 1 Step 1
                    ' need to store 4 entries for each sentence

                    'Store 4 entries of satellite data for the first message
                    ' 2nd message goes to 5-8 etc
                    CurrentGSVData((GSVMessageNumber - 1) * 4 + i).SVid = Val(GPSSentence(4 * (i + 1)))
                    CurrentGSVData((GSVMessageNumber - 1) * 4 + i).SVcno = Val(GPSSentence(4 * (i + 1) + 3))

                Next


                'Only update the bar chart once, when the last sentence of the GSV cycle is arrived
                If GSVMessageNumber = NumGSVMessages Then

                    'build  the sat list
                    'reset list to empty each time
                    GPSList.Clear()

                    'use the stored array data to update the bargraph
                    'for example - x=1 -> SV GSVData(x-1).SVid
                    '                    CNo GSVData(x-1).SVcno

                    ' whether satellite is active or not, display the signal level
                    For x = 1 To 16
                        ' z = 1 if id is in GSA
                        x1 = CDbl(CurrentGSVData(x - 1).SVid)
                        y1 = CDbl(CurrentGSVData(x - 1).SVcno)

                        ' The Z value picks the bar colour: 1 (id listed in the last GSA) draws
                        ' green and 0 draws blue, matching the 0 to 1 gradient range set in
                        ' GPSChartInit.
                        If Array.IndexOf(CurrentGSAData, CurrentGSVData(x - 1).SVid) <> -1 Then
                            z1 = 1
                        Else
                            z1 = 0
                        End If

                        GPSList.Add(x1, y1, z1)
                    Next

                    ZedGraphControlGPS.Invalidate()


                End If

                'update the data fields on the main screen
                LabelSVInUseData.Text = NumSVInUse
                LabelSVInViewData.Text = NumSVInView

            Case Is = "$GPGSA", "$GNGSA"
                'Sats in use?

                For i = 3 To 14
                    'store sv id's in the array
                    CurrentGSAData(i - 3) = Val(GPSSentence(i))
                Next

            Case Is = "$GPGGA"
                'GPS Fix data
                'Update the number on in use data
                'Numbers in use only display on a GSV sentence
                NumSVInUse = Val(GPSSentence(7))

            Case "$GPTXT"
                'text
                'Get the GPS software version
                If GPSSentence(4).Contains("ROM CORE") Then
                    idx = GPSSentence(4).IndexOf(".")
                    ' Takes the digit before the first "." and the next three characters, e.g.
                    ' "ROM CORE 1.00 (x)" gives "1.00".
                    CurrentVersionInfo.GPSSWVer = GPSSentence(4).Substring(idx - 1, 4)

                    'go to version page, update version labels
                    LabelGPSVer.Text = CurrentVersionInfo.GPSSWVer
                End If


            Case Else
                'anything else?

        End Select

    End Sub

    ''' <summary>
    ''' Handles the timer if no data is received from GPS
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TimerGPSLock_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerGPSLock.Elapsed
        'update the GPS Diag tab and set the overall status to 'BAD'


        TimerGPSLock.Enabled = False

        LabelGPSFix.Text = "No Fix"
        LabelGPSUTC.Text = "No Fix"
        LabelGPSLat.Text = "No Fix"
        LabelGPSLong.Text = "No Fix"
        LabelGPSSOG.Text = "No Fix"
        LabelGPSCOG.Text = "No Fix"
        LabelSVInUseData.Text = "No Fix"
        LabelSVInViewData.Text = "No Fix"
        UpdateDiagStatus(DiagState.GPS_BAD)

    End Sub

    Private Sub ParseNMEAString(ByVal IncomingSentence As String)
        'parses data received on serial port


        If IncomingSentence Is Nothing Then Exit Sub

        'check that an opening marker has been detected
        If (IncomingSentence.StartsWith("!") Or IncomingSentence.StartsWith("$")) = False Then
            'Unknown data
            ParseBootString(IncomingSentence)
            Exit Sub
        End If
        'test checksum and bail out if invalid
        If Not IsNMEAChkSumValid(IncomingSentence) Then

            Exit Sub
        End If

        'if valid, enable the tabs required to parse the sentence data
        If Me.HasConnected = False Then
            Me.HasConnected = True
            TimerConnectionTimeout.Enabled = False
            ConnectCount = 0
            StartupMessageCount = 0

            TimerStartup.Enabled = True

        End If

        'get data fields
        Dim data() As String = IncomingSentence.Split(New String() {","}, StringSplitOptions.None)

        'Parse the sentence type
        Select Case data(0)
            Case "$PSRT"
                'addressed to application and needs to be processed

                ParsePSRTString(data)

            Case "!AIVDO"

                ParseAIVDOString(data)
            Case "!AIVDM"
                ParseAIVDMString(data)

            ' Matched so that it falls into no other branch; nothing is done with it.
            Case "$AITXT"
            Case "$AIALR"
                ParseAIALRString(data)

            Case "$GPRMC", "$GPVTG", "$GPGGA", "$GPGSA", "$GPGSV", "$GPGLL", "$GPZDA", "$GPTXT", "$GNRMC", "$GNGSA"
                'Direct to GPS? may want to use in future?
                ParseGPSString(data)
            Case "$AISSD"
                ParseAISSDString(data)
            Case "$AIVSD"
                ParseAIVSDString(data)

            Case Else

        End Select


    End Sub


    Private Sub ParseAIVDMString(ByVal AIVDMSentence() As String)
        'parse the data from !AIVDM sentence (received traffic)
        Dim Channel As String
        Dim RequestedMessageID As Integer
        Dim NumSentences As Integer
        Dim CurrentPartNo As Integer
        Dim VDMData As String
        Dim NumFill As Integer
        Dim VDMMessage As String    'deals with multiple NMEA sentences!

        'show an orange LED
        UpdateDiagStatus(DiagState.RX_OK)

        ' These fields are converted to Integer implicitly and throw on non-numeric text. The
        ' layout is 1 count, 2 part number, 3 sequential id, 4 channel, 5 payload, 6 fill bits.
        NumSentences = AIVDMSentence(1)

        CurrentPartNo = AIVDMSentence(2)
        Channel = AIVDMSentence(4)

        VDMData = AIVDMSentence(5)
        ' The last field carries the checksum, e.g. "0*hh", so only its first character, the fill
        ' bit count, is taken.
        NumFill = AIVDMSentence(6).Substring(0, 1)

        ' Counted once per sentence, so each part of a multi-part message adds one.
        Select Case Channel
            Case "A"
                CurrentStatistics.NumRXA = CurrentStatistics.NumRXA + 1
            Case "B"
                CurrentStatistics.NumRXB = CurrentStatistics.NumRXB + 1
        End Select


        'is this part of a messages multiple parts
        If NumSentences > 1 Then
            'get sequential message id (should be field 3)
            Try
                'Get the sentence message no
                RequestedMessageID = AIVDMSentence(3)
            Catch ex As Exception

            End Try

            'get data field (should be in field 5)

            VDMMessage = VDLConv.MultiPartMessage(NumSentences, CurrentPartNo, RequestedMessageID, VDMData)
            ' An empty result means the message is not complete yet, so nothing more is done for
            ' this part.
            If VDMMessage = "" Then
                Exit Sub
            Else
                VDMData = VDMMessage

            End If

        Else
            VDMData = AIVDMSentence(5)
        End If


        'Get the sentence message no
        RequestedMessageID = VDLConv.GetVDLMessageID(VDMData)

        HandleVDMMessage(RequestedMessageID, VDMData, NumFill)

    End Sub

    Private Sub ParseAIVDOString(ByVal AIVDOSentence() As String)
        'parse the data from !AIVDO sentence (Our transmission)

        If AIVDOSentence(4) = "" Then
            'should be a retuen from !AIVDO command, or TX time-outs -
            Exit Sub
        End If

        'handle Own vessel
        'flash a green LED on the update screen
        UpdateDiagStatus(DiagState.TX_OK)

        'Own ship vessel broadcast - only add these to stats if we have manally serviced the IRQ time-out disabling flag
        If TX_TimeoutFlag = False Then
            Select Case AIVDOSentence(4)
                Case "A"
                    CurrentStatistics.NumTXA = CurrentStatistics.NumTXA + 1
                Case "B"
                    CurrentStatistics.NumTXB = CurrentStatistics.NumTXB + 1
            End Select
        End If

        If AIVDOSentence(5).StartsWith("B") Then



        End If


        If BeepOnAISTransmissionToolStripMenuItem.Checked Then
            My.Computer.Audio.PlaySystemSound(System.Media.SystemSounds.Beep)

        End If
    End Sub

    Private Sub ParseAISSDString(ByVal AISSDString() As String)
        'parse the string and POST data to the appropriate textboxes.

        CurrentStaticData.CallSign = AISSDString(1).TrimEnd(New Char() {"@"})
        CurrentStaticData.Name = AISSDString(2).TrimEnd(New Char() {"@"})
        CurrentStaticData.DimensionA = Val(AISSDString(3))
        CurrentStaticData.DimensionB = Val(AISSDString(4))
        CurrentStaticData.DimensionC = Val(AISSDString(5))
        CurrentStaticData.DimensionD = Val(AISSDString(6))

        UpdateStaticDataDisplay()

    End Sub


End Class
