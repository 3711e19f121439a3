' Drives the device-facing side of FormMain: alarm tables, tab-change handlers that start or stop
' polling and send queries, static-data editing and validation, NMEA checksum helpers, and
' firmware update. The update is a state machine kept in CurrentUpdateState.
' ButtonStartUpdate_Click enters it, UpdateStateMachine acts on the current state, ParseBootString
' advances it on bootloader replies, and TimerSWUpdate_Elapsed writes delayed records.
' ButtonUpdateFile_Click must fill UpdateHex before the start button is enabled, because
' UpdateSendHex streams that array line by line. The init routines put tab controls and shared
' records such as CurrentStaticData and CurrentStatistics back to their starting values.
Imports System.IO.Ports
Imports System.Text.Encoding
Imports System.IO
Imports System.Drawing.Image
Imports System.Math
Imports System.Threading


Partial Public Class FormMain
    Inherits System.Windows.Forms.Form
    'The FormMain class contain the states for all the applications tabs in the InitAlarms()..initBinaryMsgTab() functions

    Sub InitAlarms()
        'Initialize the alarms states
        AlarmNum(0) = AlarmID.AlarmIDAIS
        ' Slot n of the parallel arrays AlarmNum, AlarmName and AlarmState describes one alarm.
        ' UpdateAlarmDisplay loops over exactly these 13 slots (0 to 12), so adding an alarm means
        ' extending the arrays and that loop bound together.
        AlarmName(0) = "General AIS fault"
        AlarmState(0) = False

        AlarmNum(1) = AlarmID.AlarmIDTX
        AlarmName(1) = "Transmitter fault"
        AlarmState(1) = False

        AlarmNum(2) = AlarmID.AlarmIDRX1
        AlarmName(2) = "Receiver 1 fault"
        AlarmState(2) = False

        AlarmNum(3) = AlarmID.AlarmIDRX2
        AlarmName(3) = "Receiver 2 fault"
        AlarmState(3) = False

        AlarmNum(4) = AlarmID.AlarmIDSensor
        AlarmName(4) = "Position sensor fault"
        AlarmState(4) = False

        AlarmNum(5) = AlarmID.AlarmIDSOG
        AlarmName(5) = "SOG data fault"
        AlarmState(5) = False

        AlarmNum(6) = AlarmID.AlarmIDCOG
        AlarmName(6) = "COG data fault"
        AlarmState(6) = False

        AlarmNum(7) = AlarmID.AlarmIDNoiseA
        AlarmName(7) = "Channel A Noise fault"
        AlarmState(7) = False

        AlarmNum(8) = AlarmID.AlarmIDNoiseB
        AlarmName(8) = "Channel B Noise fault"
        AlarmState(8) = False

        AlarmNum(9) = AlarmID.AlarmID12V
        AlarmName(9) = "12V Power supply fault"
        AlarmState(9) = False

        AlarmNum(10) = AlarmID.AlarmID6V
        AlarmName(10) = "6V Power supply fault"
        AlarmState(10) = False

        AlarmNum(11) = AlarmID.AlarmID3V3
        AlarmName(11) = "3V3 Power supply fault"
        AlarmState(11) = False

        AlarmNum(12) = AlarmID.AlarmIDVSWR
        AlarmName(12) = "VHF Antenna VSWR fault"
        AlarmState(12) = False
    End Sub


    Sub UpdateAlarm(ByVal AlarmID As Integer, ByVal AlarmCondition As String)
        'Update the state of an alarm
        Dim Index As Integer
        ' Array.IndexOf finds the slot whose AlarmNum matches the incoming ID. An ID not in the
        ' table gives -1, and the call then changes nothing.
        Index = Array.IndexOf(AlarmNum, AlarmID)
        If Index <> -1 Then
            ' Only "A" marks the alarm active. "V" and any other text, including an empty string,
            ' clear it. For example, condition "A" for the ID in slot 1 sets AlarmState(1) to
            ' True.
            If AlarmCondition = "A" Then
                AlarmState(Index) = True
            ElseIf AlarmCondition = "V" Then
                AlarmState(Index) = False
            Else
                AlarmState(Index) = False
            End If
        End If
    End Sub

    Sub UpdateAlarmDisplay()
        'Check for changes in the alarm state
        Dim Count As Integer
        ' The list box is synchronised with AlarmState rather than rebuilt. Active names are added
        ' once and cleared names removed, so repeated calls add no duplicates and keep the
        ' existing order. The name string is the lookup key, so two alarms with the same name
        ' would share one list entry.
        For Count = 0 To 12
            If AlarmState(Count) = True Then
                If (ListBoxAlarms.Items.Contains(AlarmName(Count)) = False) Then
                    ListBoxAlarms.Items.Add(AlarmName(Count))
                End If
            Else
                If ListBoxAlarms.Items.Contains(AlarmName(Count)) Then
                    ListBoxAlarms.Items.Remove(AlarmName(Count))
                End If
            End If
        Next

    End Sub

    'State machines for tab control
    Private Sub GPSTab_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles GPSTab.Enter
        'Refresh the GPS Data whne the tab is brought into focus.
        GPSDiagOn()
    End Sub

    Private Sub GPSTab_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles GPSTab.Leave
        'Disable the GPS data when not in focus.
        GPSDiagOff()
    End Sub
    Private Sub DiagnosticsTab_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DiagnosticsTab.Enter
        'Check the version of the AIS software. Enable the GroupBox if correct version. Disable GroupBox and Picture objects if
        'the wrong software version

        If CurrentVersionInfo.AISSWVerRev >= 2 Then
            ' With AutoReset True, TimerDiagnostics keeps firing until DiagnosticsTab_Leave stops
            ' it.
            TimerDiagnostics.AutoReset = True
            TimerDiagnostics.Start()
            GroupBoxLED.Enabled = True
            GroupBoxInternal.Enabled = True
        Else
            ' For revisions below 2 the timer is never started, and the readouts go back to the
            ' same off/"?" values that initDiagTab sets, so no earlier readings stay on screen.
            GroupBoxLED.Enabled = False
            GroupBoxInternal.Enabled = False
            PicturePowerLED.Image = My.Resources.LED_off
            PictureErrorLED.Image = My.Resources.LED_off
            PictureTimeoutLED.Image = My.Resources.LED_off
            PictureSRMLED.Image = My.Resources.LED_off

            Label12VPSU.Text = "?"
            Label6VPSU.Text = "?"
            Label3V3PSU.Text = "?"

            LabelRSSIRx1.Text = "?"
            LabelRSSIRx2.Text = "?"

            LabelTXFwdPwr.Text = "?"
            LabelTxRevPwr.Text = "?"
        End If


    End Sub
    Private Sub DiagnosticsTab_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DiagnosticsTab.Leave
        'Update the Static diagnostics only when the tab is in focus
        TimerDiagnostics.Stop()
    End Sub
    Private Sub TabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl.SelectedIndexChanged
        ' Each selection change triggers a one-off action for the newly selected tab. Static and
        ' Diagnostics re-read device data, Update resets its controls, and Commands queries the
        ' unit. Other tabs do nothing here.
        If TabControl.SelectedTab Is StaticTab Then
            GetStaticData()
        ElseIf TabControl.SelectedTab Is DiagnosticsTab Then
            GetStaticData()
            GetSwVersions()
        ElseIf TabControl.SelectedTab Is UpdateTab Then
            ButtonStartUpdate.Enabled = False
            LabelUpdateMsg.Text = "Please select update file"
            LabelUpdateMsg.ForeColor = Color.Black
            ProgressBarUpdate.Value = 0
            ' File selection stays disabled if either the port is not at BOOTLOADER_BAUD_RATE or
            ' FileReadMode is set. Both conditions must be clear before an update file can be
            ' chosen.
            If SerialPort1.BaudRate <> BOOTLOADER_BAUD_RATE Or FileReadMode Then
                LabelUpdateMsg.Text = "Baud rate must be set to 38400 during software update"
                LabelUpdateMsg.ForeColor = Color.Red
                ButtonUpdateFile.Enabled = False
            Else
                ButtonUpdateFile.Enabled = True
            End If
        ElseIf TabControl.SelectedTab Is CommandsTab Then
            ' The four query sentences go out only while the port is open. With it closed,
            ' selecting the tab sends nothing and shows no message.
            If SerialPort1.IsOpen = True Then
                SendCommand("$DUAIQ,SER*20")
                SendCommand("$DUAIQ,ALM*24")
                SendCommand("$DUAIQ,GER*34")
                SendCommand("$DUAIQ,STXT*6F")
            End If
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        SplashScreen1.Show()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ButtonUpdateFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdateFile.Click
        'Read the selected update file into the hex array. Check that the file looks like a hex file
        Dim HexFileName As String
        Dim i As Integer

        OpenFileDialogUpdate.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        OpenFileDialogUpdate.Filter = "hex files (*.hex)|*.hex"
        OpenFileDialogUpdate.RestoreDirectory = True
        If OpenFileDialogUpdate.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If OpenFileDialogUpdate.FileName <> "" Then
                ' The whole file is read into UpdateHex as an array of lines, replacing any file
                ' loaded earlier. UpdateSendHex later writes these lines exactly as read.
                UpdateHex = File.ReadAllLines(OpenFileDialogUpdate.FileName)
                ' Only the part after the last backslash is shown in the message, so
                ' "C:\fw\app.hex" shows "app.hex". With no backslash, LastIndexOf gives -1 and
                ' Substring(0) keeps the whole name.
                i = OpenFileDialogUpdate.FileName.LastIndexOf("\")
                HexFileName = OpenFileDialogUpdate.FileName.Substring(i + 1)
                ' Only the second line and the last line are checked for the ":" record prefix.
                ' Other lines are sent unchecked; a file of fewer than two lines is invalid.
                If UpdateHex.Length > 1 AndAlso UpdateHex(1).StartsWith(":") AndAlso UpdateHex(UpdateHex.Length - 1).StartsWith(":") Then
                    LabelUpdateMsg.Text = "Ready to start update using " & HexFileName
                    ButtonStartUpdate.Enabled = True
                Else
                    LabelUpdateMsg.Text = "Invalid update file" & HexFileName
                    ButtonStartUpdate.Enabled = False
                End If
            Else
                ' Cancelling the dialog leaves the buttons unchanged. Only an empty name returned
                ' with OK disables the start button here.
                ButtonStartUpdate.Enabled = False
            End If
        End If
    End Sub

    Private Sub ParseBootString(ByVal BootString As String)
        'ISP bootloader messages are different for AIS software version. Depending on the current update state, the
        'string value of the bootloader response are checked to advance the update

        If BootString.StartsWith(" - FPGA ISP") And CurrentUpdateState = UpdateState.WaitBootResponse Then
            CurrentUpdateState = UpdateState.SendAppCmd
            UpdateStateMachine()
        End If

        ' Matching both with and without a leading space lets either form of the reply advance the
        ' state.
        If (BootString.StartsWith(" Application area erased") Or BootString.StartsWith("Application area erased")) And CurrentUpdateState = UpdateState.WaitEraseResponse Then
            CurrentUpdateState = UpdateState.SendHex
            UpdateStateMachine()
        End If

        If (BootString.StartsWith(" Download complete") Or BootString.StartsWith("Download complete")) And CurrentUpdateState = UpdateState.CheckHexResponse Then
            CurrentUpdateState = UpdateState.WaitSecondPowerCycle
            UpdateStateMachine()
        End If


    End Sub
    Private Sub ButtonStartUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonStartUpdate.Click
        'Update the States
        ButtonUpdateFile.Enabled = False
        ButtonStartUpdate.Enabled = False
        ButtonDisconnect.Enabled = False
        TabControl.Enabled = False
        ' Controls that could change the connection, the file or the tab are disabled before the
        ' machine starts. Only the UpdateComplete state turns them back on.
        CurrentUpdateState = UpdateState.StartUpdate
        UpdateStateMachine()

    End Sub
    Private Sub UpdateStateMachine()
        'State machine to control the software update
        Select Case CurrentUpdateState
            ' States with empty branches take no action when run. The machine leaves them only
            ' when CurrentUpdateState is assigned elsewhere, for example in ParseBootString or
            ' TimerSWUpdate_Elapsed.
            Case UpdateState.NotInUpdateMode

            Case UpdateState.StartUpdate

                ' Units reporting AISSWVerRev 1 or above receive two sentences through
                ' SendCommand. Older units instead get a prompt to cycle power by hand. Either way
                ' the state moves on to WaitFirstPowerCycle.
                If CurrentVersionInfo.AISSWVerRev >= 1 Then
                    SendCommand("$PSRT,012,,,(--QuaRk--)*4B")
                    SendCommand("$PSRT,RST,01*51")
                Else
                    LabelUpdateMsg.Text = "Please cycle power to the AIS unit"
                End If
                CurrentUpdateState = UpdateState.WaitFirstPowerCycle

            Case UpdateState.WaitFirstPowerCycle

            Case UpdateState.SendBootPass
                ' With the port closed nothing is written and the state stays at SendBootPass, so
                ' a later call tries again.
                If SerialPort1.IsOpen = True Then
                    SerialPort1.WriteLine("$PSRT,013,,,[[KanDLe]]" & vbCrLf)
                    CurrentUpdateState = UpdateState.WaitBootResponse
                End If

            Case UpdateState.WaitBootResponse

            ' This state only arms the timer. The record itself is written 2000 ms later by
            ' TimerSWUpdate_Elapsed, which also moves the state to WaitEraseResponse.
            Case UpdateState.SendAppCmd
                TimerSWUpdate.Interval = 2000
                TimerSWUpdate.Enabled = True
                TimerSWUpdate.Start()


            Case UpdateState.WaitEraseResponse

            Case UpdateState.SendHex
                LabelUpdateMsg.Text = "Sending update - please wait"
                LabelUpdateMsg.ForeColor = Color.Red
                ' Baud detection and the vessel timer are paused for the whole transfer.
                ' UpdateComplete restores both.
                AllowBaudDetect = False
                TimerVesselsUpdate.Stop()
                ' UpdateSendHex returns only after every line has been written. By then it has
                ' already set WaitSecondPowerCycle and re-entered this method.
                UpdateSendHex()

            Case UpdateState.CheckHexResponse

            Case UpdateState.WaitSecondPowerCycle
                ' The automatic reset needs both AISSWVerRev >= 1 and FPGAVer >= 5.
                ' TimerSWUpdate_Elapsed writes it 3000 ms later. If either condition fails, the
                ' user is asked to cycle power instead.
                If CurrentVersionInfo.AISSWVerRev >= 1 And CurrentVersionInfo.FPGAVer >= 5 Then
                    LabelUpdateMsg.Text = "Resetting unit - please wait"
                    TimerSWUpdate.Interval = 3000
                    TimerSWUpdate.Enabled = True
                    TimerSWUpdate.Start()
                Else
                    LabelUpdateMsg.Text = "Update sent - please cycle power to AIS unit"
                    LabelUpdateMsg.ForeColor = Color.Green
                End If
            Case UpdateState.CheckBootOK

            Case UpdateState.UpdateComplete
                LabelUpdateMsg.Text = "Update completed"
                MessageBox.Show(Me, "Software update completed", "proAIS", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ButtonUpdateFile.Enabled = True
                ButtonStartUpdate.Enabled = True
                TabControl.Enabled = True
                ButtonDisconnect.Enabled = True
                ' Returning to NotInUpdateMode makes ParseBootString ignore any further bootloader
                ' lines until a new update starts.
                CurrentUpdateState = UpdateState.NotInUpdateMode
                AllowBaudDetect = True
                TimerVesselsUpdate.Start()

            Case UpdateState.Failure

        End Select


    End Sub
    Private Sub TimerSWUpdate_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerSWUpdate.Elapsed

        'Function for timing purposes
        If CurrentUpdateState = UpdateState.SendAppCmd Then
            ' WriteLine appends the port's NewLine after the explicit vbCr.
            SerialPort1.WriteLine(":00000005FB" & vbCr)
            TimerSWUpdate.Stop()
            TimerSWUpdate.Enabled = False
            CurrentUpdateState = UpdateState.WaitEraseResponse

        End If

        If CurrentUpdateState = UpdateState.WaitSecondPowerCycle Then
            SerialPort1.WriteLine(":0000000EF2" & vbCrLf)
            ' This branch leaves the state at WaitSecondPowerCycle. Stopping the timer is what
            ' prevents the record from being written again on later ticks.
            TimerSWUpdate.Stop()
            TimerSWUpdate.Enabled = False
        End If


    End Sub

    Sub UpdateSendHex()
        'Function to cycle progress bar an send update command

        Dim HexString As String
        Dim CurrentLine As Integer
        Dim ProgressValue As Integer
        Dim LastValue As Integer

        CurrentLine = 0
        ProgressValue = 0
        LastValue = 0
        ' Lines are written synchronously in file order, with no wait for a per-line reply from
        ' the unit.
        For Each HexString In UpdateHex
            SerialPort1.WriteLine(HexString)
            CurrentLine = CurrentLine + 1
            ProgressValue = (CurrentLine / UpdateHex.Length) * 100
            If ProgressValue > LastValue Then
                LastValue = ProgressValue
                ProgressBarUpdate.Value = LastValue
            End If
            ' DoEvents processes pending window messages between lines so the form repaints during
            ' the transfer. It also lets other event handlers run in the middle of this loop.
            Application.DoEvents()
        Next
        ' The state is set here as soon as the last line is written, without waiting for any
        ' reply.
        CurrentUpdateState = UpdateState.WaitSecondPowerCycle
        UpdateStateMachine()

    End Sub
    Function CalcNMEAChkSum(ByVal Sentence As String) As String
        'Calculate the checksum of the NMEA sentence passed. ! and $ are ignored, Calculation stops 
        'at end of sentence or when a * is detected.

        Dim Chksum As Integer
        Dim ch1 As Char

        ' Chksum starts at 0, and 0 Xor x equals x, so the first-character branch gives the same
        ' result as a plain Xor. For "$AB*", "$" is skipped, 0x41 Xor 0x42 gives 0x03, the loop
        ' stops at "*", and the result is "03". "$" and "!" are skipped wherever they appear.
        ' Convert.ToByte throws OverflowException for characters above U+00FF.
        For Each ch1 In Sentence
            Select Case ch1
                Case "$"c
                    Continue For
                Case "!"c
                    Continue For
                Case "*"c
                    Exit For
            End Select
            If Chksum = 0 Then
                Chksum = System.Convert.ToByte(ch1)
            Else
                Chksum = Chksum Xor System.Convert.ToByte(ch1)
            End If
        Next
        ' X2 gives two uppercase hex digits with a leading zero, so 3 becomes "03" and 255 becomes
        ' "FF".
        Return Chksum.ToString("X2")
    End Function
    Function IsNMEAChkSumValid(ByVal Sentence As String) As Boolean

        'Check if the checksum at the end of the sentence matches the calculated value. Comparison is case sensitive
        Dim CheckSumCalc As String
        Dim CheckSumSent As String

        ' Without a "*", IndexOf gives -1, so Substring(0) takes the whole sentence. The check
        ' below then cuts it to its first two characters.
        CheckSumSent = Sentence.Substring(Sentence.IndexOf("*") + 1)

        If CheckSumSent.Length > 2 Then
            ' Text after the two checksum digits, such as a trailing CR/LF, is dropped before the
            ' comparison.
            CheckSumSent = CheckSumSent.Remove(2)
        End If

        CheckSumCalc = CalcNMEAChkSum(Sentence)
        ' The calculated value is always uppercase, so a sentence whose checksum uses lowercase
        ' hex digits fails this check.
        If CheckSumSent = CheckSumCalc Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub ButtonUpdateStatic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdateStatic.Click
        'Check any changes to MMSI. If so, chheck that the MMSI is valid.
        'Assemble the Name, Callsign, Vendor ID and the dimensions into the AISSD string.
        'Assemble the Vessel type into the VSD string
        'Assemble the SRM type and Blue LED function into the SRM string
        Dim CurrentSD As StaticData
        Dim SDString As String
        Dim SRMString As String

        ' Nothing at all is sent or re-read while the port is closed.
        If SerialPort1.IsOpen = True Then
            ' The MMSI is programmed only when the unit currently reports "000000000" and the
            ' entry differs from it. Otherwise the MMSI is not sent, and the remaining static data
            ' still goes out below.
            If CurrentStaticData.MMSI = "000000000" And MaskedTextBoxMMSI.Text <> "000000000" Then
                If ValidateMMSI(MaskedTextBoxMMSI.Text) = True Then
                    'new MMSI to be programmed
                    DialogMMSI.LabelMMSIWarn.Text = "Is the MMSI " & MaskedTextBoxMMSI.Text & " correct?"
                    If DialogMMSI.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        Dim MMSIString As String = ComposeNMEAMMSI(MaskedTextBoxMMSI.Text)
                        ' Each configuration sentence is preceded by the same $PSRT,012 sentence,
                        ' both here and for the AISSD, VSD and SRM sentences below.
                        SendCommand("$PSRT,012,,,(--QuaRk--)*4B")
                        SendCommand(MMSIString)
                    Else
                        MessageBox.Show("MMSI not programmed", "proAIS", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        MaskedTextBoxMMSI.Text = CurrentStaticData.MMSI
                    End If
                Else
                    MessageBox.Show("MMSI invalid, please check your entry is 9 digits long", "proAIS", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

            CurrentSD = New StaticData
            CurrentSD.Name = MaskedTextBoxName.Text
            CurrentSD.CallSign = MaskedTextBoxCallSign.Text
            CurrentSD.VendorID = MaskedTextBoxVendor.Text

            ' Val reads the leading number and gives 0 for empty text, so "12" becomes 12 and ""
            ' becomes 0. Range limits are enforced by the Validating handlers, not here.
            CurrentSD.DimensionA = Val(MaskedTextBoxDimA.Text)
            CurrentSD.DimensionB = Val(MaskedTextBoxDimB.Text)
            CurrentSD.DimensionC = Val(MaskedTextBoxDimC.Text)
            CurrentSD.DimensionD = Val(MaskedTextBoxDimD.Text)
            SDString = ComposeNMEAAISSD(CurrentSD)

            SendCommand("$PSRT,012,,,(--QuaRk--)*4B")
            SendCommand(SDString)

            If (ComboBoxVesselType.SelectedItem IsNot Nothing) Then

                ' The vessel type is the first two characters of the selected item's text.
                ' Substring throws ArgumentOutOfRangeException if that text is shorter than two
                ' characters.
                CurrentSD.VesselType = ComboBoxVesselType.SelectedItem.ToString.Substring(0, 2)
                If CurrentSD.VesselType = "" Or CurrentSD.VesselType Is Nothing Then
                    CurrentSD.VesselType = "36"
                End If
            Else
                CurrentSD.VesselType = "36"
            End If
            ' The code is zero-padded to three characters, so the default "36" becomes "036".
            CurrentSD.VesselType = CurrentSD.VesselType.PadLeft(3, "0")
            SDString = ComposeNMEAVSD(CurrentSD)

            SendCommand("$PSRT,012,,,(--QuaRk--)*4B")
            SendCommand(SDString)

            CurrentSD.VendorID = MaskedTextBoxVendor.Text
            ' A short vendor entry is padded with "@" to seven characters, so "AB" becomes
            ' "AB@@@@@".
            If CurrentSD.VendorID.Length < 7 Then
                CurrentSD.VendorID = CurrentSD.VendorID.PadRight(7, "@")
            End If
            If RadioButtonSWSRM.Checked = True Then
                CurrentSD.SRMConfig = SRMType.SRM
            ElseIf RadioButtonSWTXOff.Checked = True Then
                CurrentSD.SRMConfig = SRMType.TxOff
            ElseIf RadioButtonToggleTX.Checked = True Then
                CurrentSD.SRMConfig = SRMType.TXToggle
            Else
                CurrentSD.SRMConfig = SRMType.NoSwitch
            End If

            'Blue LED function
            If RadioButtonLED_SW.Checked = True Then
                CurrentSD.LEDConfig = BlueLEDType.SwitchFunction
            ElseIf RadioButtonLED_RX.Checked = True Then
                CurrentSD.LEDConfig = BlueLEDType.RX_TrafficFunction
            Else
                CurrentSD.LEDConfig = BlueLEDType.SwitchFunction
            End If
            ' ComposeNMEASRM receives this fixed vendor value rather than the padded entry from
            ' MaskedTextBoxVendor.
            CurrentSD.VendorID = "PRINOLOR@@"
            SRMString = ComposeNMEASRM(CurrentSD)
            SendCommand("$PSRT,012,,,(--QuaRk--)*4B")
            SendCommand(SRMString)

            ' The static data is re-read only after all sentences have been sent. The confirmation
            ' box then blocks until it is closed.
            GetStaticData()
            MessageBox.Show("Static data updated", "proAIS", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' These two writes go straight to SerialPort1.WriteLine instead of SendCommand, after
            ' the message box has been dismissed.
            SerialPort1.WriteLine("$PSRT,012,,,(--QuaRk--)*4B" & vbCrLf)

            SerialPort1.WriteLine("$PSRT,ALM,0001*44")
        End If
    End Sub

    Private Sub MaskedTextBoxMMSI_MaskInputRejected(ByVal sender As Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs) Handles MaskedTextBoxMMSI.MaskInputRejected
        'Show the tooltip if mask is rejected
        ToolTip1.ToolTipTitle = "Invalid input"
        ToolTip1.Show("Only digits (0-9) are allowed in the MMSI. The MMSI mut be nine digits long", MaskedTextBoxMMSI, 5000)
    End Sub

    Private Sub ButtonMMSIInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonMMSIInfo.Click
        'Open the dialog
        AboutBoxMMSI.ShowDialog()
    End Sub

    Private Function ValidateMMSI(ByVal MMSI As String) As Boolean
        'The MMSI must be nine digits long and must be numeric
        Dim ch As Char

        ' Length is checked first. Char.IsNumber accepts any Unicode numeric character, so digits
        ' from other scripts also pass the loop below.
        If MMSI.Length() <> 9 Then
            Return False
        End If

        For Each ch In MMSI
            If Char.IsNumber(ch) = False Then

                Return False
            End If
        Next
        Return True

    End Function

    Private Sub MaskedTextBoxDimA_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MaskedTextBoxDimA.Validating
        'Validate ranges for Dimension A
        If Val(MaskedTextBoxDimA.Text) < 0 Or Val(MaskedTextBoxDimA.Text) > 511 Then
            e.Cancel = True
            MaskedTextBoxDimA.Select(0, MaskedTextBoxDimA.Text.Length)
            Me.ErrorProvider1.SetError(Me.MaskedTextBoxDimA, "Dimension must be 0 to 511 meters")
        End If
    End Sub

    Private Sub MaskedTextBoxDimB_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MaskedTextBoxDimB.Validating
        'Validate ranges for Dimension B
        If Val(MaskedTextBoxDimB.Text) < 0 Or Val(MaskedTextBoxDimB.Text) > 511 Then
            e.Cancel = True
            MaskedTextBoxDimB.Select(0, MaskedTextBoxDimB.Text.Length)
            Me.ErrorProvider1.SetError(Me.MaskedTextBoxDimB, "Dimension must be 0 to 511 meters")
        End If
    End Sub

    Private Sub MaskedTextBoxDimC_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MaskedTextBoxDimC.Validating
        'Validate ranges for Dimension C
        If Val(MaskedTextBoxDimC.Text) < 0 Or Val(MaskedTextBoxDimC.Text) > 63 Then
            e.Cancel = True
            MaskedTextBoxDimC.Select(0, MaskedTextBoxDimC.Text.Length)
            Me.ErrorProvider1.SetError(Me.MaskedTextBoxDimC, "Dimension must be 0 to 63 meters")
        End If
    End Sub

    Private Sub MaskedTextBoxDimD_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MaskedTextBoxDimD.Validating
        'Validate ranges for Dimension D
        If Val(MaskedTextBoxDimD.Text) < 0 Or Val(MaskedTextBoxDimD.Text) > 63 Then
            e.Cancel = True
            MaskedTextBoxDimD.Select(0, MaskedTextBoxDimD.Text.Length)
            Me.ErrorProvider1.SetError(Me.MaskedTextBoxDimD, "Dimension must be 0 to 63 meters")
        End If
    End Sub

    Private Sub MaskedTextBoxDimA_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaskedTextBoxDimA.Validated
        ' Validated is raised only when Validating did not cancel, so the error icon is cleared
        ' only once the value is accepted.
        ErrorProvider1.SetError(Me.MaskedTextBoxDimA, "")
    End Sub

    Private Sub MaskedTextBoxDimB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaskedTextBoxDimB.Validated
        ErrorProvider1.SetError(Me.MaskedTextBoxDimB, "")
    End Sub

    Private Sub MaskedTextBoxDimC_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaskedTextBoxDimC.Validated
        ErrorProvider1.SetError(Me.MaskedTextBoxDimC, "")
    End Sub

    Private Sub MaskedTextBoxDimD_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaskedTextBoxDimD.Validated
        ErrorProvider1.SetError(Me.MaskedTextBoxDimD, "")
    End Sub
    Private Sub MaskedTextBoxMMSI_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MaskedTextBoxMMSI.Validating
        'Validate ranges for MMSI
        If ValidateMMSI(MaskedTextBoxMMSI.Text) = False Then
            e.Cancel = True
            MaskedTextBoxMMSI.Select(0, MaskedTextBoxMMSI.Text.Length)
            Me.ErrorProvider1.SetError(Me.MaskedTextBoxMMSI, "MMSI must be 9 digits")
        End If
    End Sub

    Private Sub MaskedTextBoxMMSI_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaskedTextBoxMMSI.Validated
        ErrorProvider1.SetError(Me.MaskedTextBoxMMSI, "")
    End Sub


    'Init code
    Sub initStaticTab()
        'Initialize static data
        CurrentStaticData.CallSign = ""
        CurrentStaticData.DimensionA = 0
        CurrentStaticData.DimensionB = 0
        CurrentStaticData.DimensionC = 0
        CurrentStaticData.DimensionD = 0
        CurrentStaticData.LEDConfig = BlueLEDType.SwitchFunction
        ' The MMSI is reset to an empty string here, not "000000000".
        CurrentStaticData.MMSI = ""
        CurrentStaticData.Name = ""
        CurrentStaticData.SRMConfig = SRMType.NoSwitch
        CurrentStaticData.VendorID = ""
        CurrentStaticData.VesselType = ""

        'Clear data fields and set default selections
        MaskedTextBoxMMSI.Text = ""
        MaskedTextBoxCallSign.Text = ""
        MaskedTextBoxName.Text = ""
        MaskedTextBoxVendor.Text = ""
        MaskedTextBoxDimA.Text = ""
        MaskedTextBoxDimB.Text = ""
        MaskedTextBoxDimC.Text = ""
        MaskedTextBoxDimD.Text = ""
        ComboBoxVesselType.SelectedIndex = 0
        ' Selecting RadioButtonSWNone matches SRMType.NoSwitch set in CurrentStaticData above.
        RadioButtonSWNone.Select()
        MaskedTextBoxVendor.Enabled = True
        MaskedTextBoxMMSI.Enabled = True
    End Sub
    Sub initOtherVesselsTab()
        ' The vessel collection and its list view are cleared together so their contents stay in
        ' step.
        VesselList.Clear()
        ListViewDblBufferOther.Items.Clear()
    End Sub
    Sub initBinaryMsgTab()
        ListViewDblBufferMsg.Items.Clear()
    End Sub

    Sub initSerialTab()
        'Clear the works
        TextBoxConsole.Clear()
        TextBoxSerialEntry.Clear()
    End Sub
    Sub initGPSTab()
        'Initialize the GPS labels 
        LabelSVInUse.Visible = False
        LabelSVInView.Visible = False
        LabelSVInUseData.Visible = False
        LabelSVInViewData.Visible = False
        LabelGPSFix.Text = "No Fix"
        LabelGPSLat.Text = "No Fix"
        LabelGPSLong.Text = "No Fix"
        LabelGPSCOG.Text = "No Fix"
        LabelGPSSOG.Text = "No Fix"
        LabelGPSUTC.Text = "No Fix"

        LabelSVInUseData.Text = ""
        LabelSVInViewData.Text = ""
    End Sub


    Sub initDiagTab()

        'Initialize the diagnostic LED and labels
        UpdateDiagStatus(DiagState.GPS_BAD)
        UpdateDiagStatus(DiagState.MMSI_BAD)
        UpdateDiagStatus(DiagState.RX_BAD)
        UpdateDiagStatus(DiagState.TX_BAD)

        ListBoxAlarms.Items.Clear()

        LabelMainSWVer.Text = "?"
        LabelFPGAVer.Text = "?"
        LabelGPSVer.Text = "?"
        LabelSerNo.Text = "?"
        ButtonGPSGetVer.Enabled = True

        PicturePowerLED.Image = My.Resources.LED_off
        PictureErrorLED.Image = My.Resources.LED_off
        PictureTimeoutLED.Image = My.Resources.LED_off
        PictureSRMLED.Image = My.Resources.LED_off

        Label12VPSU.Text = "?"
        Label6VPSU.Text = "?"
        Label3V3PSU.Text = "?"

        LabelRSSIRx1.Text = "?"
        LabelRSSIRx2.Text = "?"

        LabelTXFwdPwr.Text = "?"
        LabelTxRevPwr.Text = "?"

        ' The counters and their labels are reset together, so the displayed numbers match the
        ' stored statistics.
        CurrentStatistics.NumRXA = 0
        CurrentStatistics.NumRXB = 0
        CurrentStatistics.NumTXA = 0
        CurrentStatistics.NumTXB = 0

        LabelNumRXA.Text = "0"
        LabelnumRXB.Text = "0"
        LabelNumTXA.Text = "0"
        LabelNumTXB.Text = "0"

    End Sub

    Sub initUpdateTab()
        'Init the Update tab
        ButtonUpdateFile.Enabled = True
        ' Start stays disabled until ButtonUpdateFile_Click accepts a file.
        ButtonStartUpdate.Enabled = False

        ProgressBarUpdate.Value = 0


    End Sub

End Class
