' Turns replies from an AIS unit into form state and builds the command sentences sent back to it.
' Each reply arrives as a comma-split array, so index 0 is the sentence tag. ParsePSRTString
' chooses a branch by the subcode in field 1 and writes into CurrentStaticData,
' CurrentVersionInfo, CurrentADCValues or CurrentBaudSettings, or sets controls directly. Queries
' go out from GetStaticData, GetSwVersions and the diagnostics timer, and their replies come back
' through these parsers. The Compose functions build outgoing sentences that end in "*" followed
' by CalcNMEAChkSum of the text before it. Serial logging shares serialLogStream,
' serialLogStreamWriter and SerialLogState, so a log must be started before StopSerialLog runs.
Imports System.IO.Ports
Imports System.IO
Imports System.Timers
Imports Bin.Conversion
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Val reads the leading number in field 1 and gives 0 if that field is not numeric. The whole
    ''' static-data display is then redrawn, not only the vessel type.
    ''' </summary>
    Private Sub ParseAIVSDString(ByVal AIVSDString As String())
        CurrentStaticData.VesselType = Val(AIVSDString(1))
        UpdateStaticDataDisplay()
    End Sub

    ''' <summary>
    ''' Because the array comes from splitting on commas, the last field still carries the "*" and
    ''' checksum. Many branches therefore cut the last field to a fixed length with Remove or
    ''' Substring before using it.
    ''' </summary>
    Private Sub ParsePSRTString(ByVal PSRTString As String())
        Select Case PSRTString(1)
            Case "010"
                ' Only the first 9 characters are kept, so "123456789*4A" becomes "123456789".
                ' Remove(9) throws if the field is shorter than 9 characters.
                CurrentStaticData.MMSI = PSRTString(4).Remove(9)
                UpdateStaticDataDisplay()
                ' An all-zero MMSI means none is programmed. UpdateStaticDataDisplay tests the
                ' same value to decide whether the MMSI box stays editable.
                If CurrentStaticData.MMSI <> "000000000" Then
                    UpdateDiagStatus(DiagState.MMSI_OK)
                Else
                    UpdateDiagStatus(DiagState.MMSI_BAD)
                End If
            Case "SWF"
                Dim SWVerString() As String
                ' The version is split into major.variant[.rev[.dev]], so "3.2.6" gives Maj 3,
                ' Variant 2, Rev 6 and Dev 0. With only one component, just Dev is reset and the
                ' other parts keep their earlier values.
                SWVerString = PSRTString(2).Split(".")
                If SWVerString.Length > 3 Then
                    CurrentVersionInfo.AISSWVerDev = CInt(SWVerString(3))
                Else
                    CurrentVersionInfo.AISSWVerDev = 0
                End If
                If SWVerString.Length >= 2 Then
                    CurrentVersionInfo.AISSWVerMaj = CInt(SWVerString(0))
                    CurrentVersionInfo.AISSWVariant = CInt(SWVerString(1))
                    If SWVerString.Length > 2 Then
                        CurrentVersionInfo.AISSWVerRev = CInt(SWVerString(2))
                    Else
                        CurrentVersionInfo.AISSWVerRev = 0
                    End If
                    If SWVerString.Length > 3 Then
                        CurrentVersionInfo.AISSWVerDev = CInt(SWVerString(3))
                    Else
                        CurrentVersionInfo.AISSWVerDev = 0
                    End If
                End If
                ' The first two characters of field 3 become the FPGA version, which drops the
                ' checksum suffix.
                CurrentVersionInfo.FPGAVer = CInt(PSRTString(3).Remove(2))
                ConfigureAppVersion(CurrentVersionInfo.AISSWVariant, CurrentVersionInfo.AISSWVerMaj, _
                                    CurrentVersionInfo.AISSWVerRev, CurrentVersionInfo.AISSWVerDev, _
                                    CurrentVersionInfo.FPGAVer)

            Case "SNO"
                If (PSRTString.Length >= 3) Then
                    If PSRTString(2).Length >= 10 Then
                        ' Two leading characters are dropped and the next eight kept, so
                        ' "XY12345678" gives "12345678". A short or missing field leaves SerNo
                        ' unchanged, but the label is refreshed anyway.
                        CurrentVersionInfo.SerNo = PSRTString(2).Remove(0, 2).Substring(0, 8)
                    End If
                End If
                LabelSerNo.Text = CurrentVersionInfo.SerNo
            Case "SRM"
                If PSRTString.Length > 4 Then
                    CurrentStaticData.VendorID = PSRTString(4).Remove(7)
                End If
                ' Field 2 equal to 1 means a switch is fitted. In the field 3 code, the units
                ' digit picks the switch function and a tens digit of 1 picks RX-traffic LED mode,
                ' so 12 gives TxOff with RX traffic. ComposeNMEASRM writes the same pairs, so the
                ' two tables must stay in step.
                If Val(PSRTString(2)) = 1 Then
                    Select Case Val(PSRTString(3))
                        Case 0
                            CurrentStaticData.SRMConfig = SRMType.NoSwitch
                            CurrentStaticData.LEDConfig = BlueLEDType.SwitchFunction
                        Case 1
                            CurrentStaticData.SRMConfig = SRMType.SRM
                            CurrentStaticData.LEDConfig = BlueLEDType.SwitchFunction
                        Case 2
                            CurrentStaticData.SRMConfig = SRMType.TxOff
                            CurrentStaticData.LEDConfig = BlueLEDType.SwitchFunction
                        Case 3
                            CurrentStaticData.SRMConfig = SRMType.TXToggle
                            CurrentStaticData.LEDConfig = BlueLEDType.SwitchFunction
                        Case 10
                            CurrentStaticData.SRMConfig = SRMType.NoSwitch
                            CurrentStaticData.LEDConfig = BlueLEDType.RX_TrafficFunction
                        Case 11
                            CurrentStaticData.SRMConfig = SRMType.SRM
                            CurrentStaticData.LEDConfig = BlueLEDType.RX_TrafficFunction
                        Case 12
                            CurrentStaticData.SRMConfig = SRMType.TxOff
                            CurrentStaticData.LEDConfig = BlueLEDType.RX_TrafficFunction
                        Case 13
                            CurrentStaticData.SRMConfig = SRMType.TXToggle
                            CurrentStaticData.LEDConfig = BlueLEDType.RX_TrafficFunction
                        ' Codes outside the table fall back to no switch with the switch LED
                        ' function.
                        Case Else
                            CurrentStaticData.SRMConfig = SRMType.NoSwitch
                            CurrentStaticData.LEDConfig = BlueLEDType.SwitchFunction
                    End Select
                Else
                    ' With no switch fitted only the LED mode is taken from the code: any value
                    ' above 9 means RX traffic.
                    CurrentStaticData.SRMConfig = SRMType.NoSwitch
                    If Val(PSRTString(3)) > 9 Then
                        CurrentStaticData.LEDConfig = BlueLEDType.RX_TrafficFunction
                    Else
                        CurrentStaticData.LEDConfig = BlueLEDType.SwitchFunction
                    End If
                End If
            Case "VER"
                ' UpdateStateMachine runs between the two checks. The second check therefore sees
                ' whatever state that call leaves, not the value that was just set.
                If CurrentUpdateState = UpdateState.WaitFirstPowerCycle Then
                    CurrentUpdateState = UpdateState.SendBootPass
                    UpdateStateMachine()
                End If
                If CurrentUpdateState = UpdateState.WaitSecondPowerCycle Then
                    CurrentUpdateState = UpdateState.UpdateComplete
                    UpdateStateMachine()
                End If
            Case "LED"
                Dim LEDState As String
                ' The first two characters of field 2 are turned into a 4-character binary string.
                ' Characters 3, 2, 1 and 0 drive the power, timeout, error and SRM LEDs.
                LEDState = IntToBin(CInt(PSRTString(2).Substring(0, 2)), 4)
                If LEDState.Chars(3) = "0" Then
                    PicturePowerLED.Image = My.Resources.LED_off
                Else
                    PicturePowerLED.Image = My.Resources.LED_green
                End If
                If LEDState.Chars(2) = "0" Then
                    PictureTimeoutLED.Image = My.Resources.LED_off
                    TX_TimeoutFlag = False
                Else
                    ' A timeout also puts a cross on the TX diagnostic and sets TX_TimeoutFlag.
                    ' Clearing the timeout bit does not restore the tick.
                    PictureTimeoutLED.Image = My.Resources.LED_amber
                    PictureBoxDiagTx.Image = My.Resources.diagcross
                    TX_TimeoutFlag = True
                End If
                If LEDState.Chars(1) = "0" Then
                    PictureErrorLED.Image = My.Resources.LED_off
                Else
                    PictureErrorLED.Image = My.Resources.LED_red
                End If
                If LEDState.Chars(0) = "0" Then
                    PictureSRMLED.Image = My.Resources.LED_off
                Else
                    PictureSRMLED.Image = My.Resources.LED_blue
                End If
            Case "ADC"
                ' Raw readings are stored unchanged, and UpdateADCDisplay scales them. Only the
                ' last field, PSU12V, is cut to 4 characters to drop the checksum.
                CurrentADCValues.ForwardPwr = PSRTString(2)
                CurrentADCValues.ReversePwr = PSRTString(3)
                CurrentADCValues.RSSIRx1 = PSRTString(4)
                CurrentADCValues.RSSIRx2 = PSRTString(5)
                CurrentADCValues.PSU3V3 = PSRTString(6)
                CurrentADCValues.PSU6V = PSRTString(7)
                CurrentADCValues.PSU12V = PSRTString(8).Substring(0, 4)
                UpdateADCDisplay()

            Case "SER"
                Dim BaudConfig As String
                Dim RS232Config As Integer
                Dim RS422Config As Integer
                Dim RS232BaudIndex As Integer
                Dim RS422BaudIndex As Integer
                ' The first four hex characters become a binary string. The 3-character slices at
                ' offsets 4 and 10 are then used as indexes into BaudLookUp.
                BaudConfig = PSRTString(4).Substring(0, 4)
                BaudConfig = HexToBin(BaudConfig)
                RS232Config = CInt(BinToUInt(BaudConfig.Substring(4, 3)))
                RS422Config = CInt(BinToUInt(BaudConfig.Substring(10, 3)))
                ' An index of zero or one past the end of BaudLookUp is ignored, so the previous
                ' baud setting stays in place.
                If (RS232Config <> 0) And (RS232Config < BaudLookUp.Length) Then
                    CurrentBaudSettings.RS232Baud = CInt(BaudLookUp(RS232Config))
                End If
                If (RS422Config <> 0) And (RS422Config < BaudLookUp.Length) Then
                    CurrentBaudSettings.RS422Baud = CInt(BaudLookUp(RS422Config))
                End If
                ' FindString matches by prefix. When it returns -1 the combo box keeps its current
                ' selection.
                RS232BaudIndex = ComboBoxRS232Baud.FindString(CurrentBaudSettings.RS232Baud)
                If RS232BaudIndex <> -1 Then
                    ComboBoxRS232Baud.SelectedIndex = RS232BaudIndex
                End If
                RS422BaudIndex = ComboBoxRS422Baud.FindString(CurrentBaudSettings.RS422Baud)
                If RS422BaudIndex <> -1 Then
                    ComboBoxRS422Baud.SelectedIndex = RS422BaudIndex
                End If
            Case "ALM"
                Dim AlarmLevel As String
                ' Only "00" (all) and "01" (active) change the radio buttons. The update button is
                ' disabled because the display now matches the unit.
                AlarmLevel = PSRTString(2).Substring(0, 2)
                If (AlarmLevel = "00") Then
                    RadioButtonALM_ALL.Checked = True
                    RadioButtonALM_ACTIVE.Checked = False
                ElseIf (AlarmLevel = "01") Then
                    RadioButtonALM_ALL.Checked = False
                    RadioButtonALM_ACTIVE.Checked = True
                End If
                ButtonUpdateALM.Enabled = False
            Case "GER"
                Dim GERrate As String
                ' Codes "00", "01" and "02" select low rate, high rate and off. Any other code
                ' leaves the radios as they were, but the update button is still disabled.
                GERrate = PSRTString(2).Substring(0, 2)
                If (GERrate = "00") Then
                    RadioButtonGPSRateLow.Checked = True
                    RadioButtonGPSRateHigh.Checked = False
                    RadioButtonGPSOff.Checked = False
                ElseIf (GERrate = "01") Then
                    RadioButtonGPSRateHigh.Checked = True
                    RadioButtonGPSRateLow.Checked = False
                    RadioButtonGPSOff.Checked = False
                ElseIf (GERrate = "02") Then
                    RadioButtonGPSRateHigh.Checked = False
                    RadioButtonGPSRateLow.Checked = False
                    RadioButtonGPSOff.Checked = True
                End If
                ButtonUpdateGPSRate.Enabled = False
            Case "VEN"
                Dim VendorCodeString As String
                ' Fields 2, 3 and 4 are joined with dashes, and the last one is cut to 6
                ' characters to drop the checksum. The vendor box is disabled once a vendor code
                ' has been read from the unit.
                VendorCodeString = PSRTString(2) & "-" & PSRTString(3) & "-" & PSRTString(4).Substring(0, 6)
                CurrentStaticData.VendorID = VendorCodeString
                MaskedTextBoxVendor.Enabled = False
            Case "TXS"
                Dim StatusCode As Integer
                ' The first four characters of field 2 give a numeric status that is compared
                ' against the TxDisableState values.
                StatusCode = CInt(PSRTString(2).Substring(0, 4))
                UpdateTxStatusDisplay(StatusCode)
            Case "RATE"
                Dim CurrentSARCycle As Integer
                ' A cycle from 2 to 30 enables SAR with that value, and 1 disables it. Any other
                ' value leaves the controls and the update button unchanged.
                CurrentSARCycle = CInt(PSRTString(3).Substring(0, 2))
                If (CurrentSARCycle >= 2) And (CurrentSARCycle <= 30) Then
                    NumericUpDownSAR.Value = CurrentSARCycle
                    RadioButtonSAREnable.Checked = True
                    ButtonUpdateSAR.Enabled = False
                End If
                If CurrentSARCycle = 1 Then
                    RadioButtonSARDisable.Checked = True
                    ButtonUpdateSAR.Enabled = False
                End If
            Case "STXT"
                Dim CurrentSRMSend As Integer
                Dim CurrentSRMText As String
                Dim LengthToCut As Integer
                ' Mode 0 selects the default text. Any other mode reads the custom text in field 3
                ' up to the "*", which removes the checksum, and then trims the "@" padding.
                CurrentSRMSend = Val(PSRTString(2))
                If CurrentSRMSend = 0 Then
                    RadioButtonSRMDefault.Checked = True
                    RadioButtonSRMCustom.Checked = False
                Else
                    RadioButtonSRMDefault.Checked = False
                    RadioButtonSRMCustom.Checked = True
                    LengthToCut = PSRTString(3).IndexOf("*")
                    CurrentSRMText = PSRTString(3).Substring(0, LengthToCut)
                    MaskedTextBoxSRMText.Text = CurrentSRMText.TrimEnd("@")
                End If
                ButtonUpdateSRMText.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' For MMSI "123456789" this builds "$PSRT,010,,,123456789*" and then appends CalcNMEAChkSum of
    ''' that string, which includes the "*".
    ''' </summary>
    Public Function ComposeNMEAMMSI(ByVal MMSI As String) As String
        Dim TempString As String = ""
        TempString = TempString & "$PSRT,010,,,"
        TempString = TempString & MMSI
        TempString = TempString & "*"
        TempString = TempString & CalcNMEAChkSum(TempString)
        Return TempString
    End Function

    ''' <summary>
    ''' The fields go in the order call sign, name, dimensions A to D, and then the fixed values
    ''' "1,0". Name and call sign are sent exactly as stored, including any "@" padding.
    ''' </summary>
    Public Function ComposeNMEAAISSD(ByVal NewStaticData As StaticData) As String
        Dim TempString As String = ""
        TempString = TempString & "$AISSD,"
        TempString = TempString & NewStaticData.CallSign & ","
        TempString = TempString & NewStaticData.Name & ","
        TempString = TempString & NewStaticData.DimensionA & ","
        TempString = TempString & NewStaticData.DimensionB & ","
        TempString = TempString & NewStaticData.DimensionC & ","
        TempString = TempString & NewStaticData.DimensionD & ","
        TempString = TempString & "1,0*"
        TempString = TempString & CalcNMEAChkSum(TempString)
        Return TempString
    End Function

    ''' <summary>
    ''' This encodes the reverse of the SRM decode table. The first code is "01" when a switch is
    ''' fitted, and the tens digit of the second code selects RX-traffic LED mode, so TxOff with RX
    ''' traffic gives "$PSRT,SRM,01,12,". If LEDConfig matches neither mode, no code pair is written
    ''' before the vendor ID.
    ''' </summary>
    Public Function ComposeNMEASRM(ByVal NewStaticData As StaticData) As String
        Dim TempString As String = ""
        TempString = TempString & "$PSRT,SRM,"
        If NewStaticData.LEDConfig = BlueLEDType.SwitchFunction Then
            Select Case NewStaticData.SRMConfig
                Case SRMType.NoSwitch
                    TempString = TempString & "00,00,"
                Case SRMType.SRM
                    TempString = TempString & "01,01,"
                Case SRMType.TxOff
                    TempString = TempString & "01,02,"
                Case SRMType.TXToggle
                    TempString = TempString & "01,03,"
            End Select
        ElseIf NewStaticData.LEDConfig = BlueLEDType.RX_TrafficFunction Then
            Select Case NewStaticData.SRMConfig
                Case SRMType.NoSwitch
                    TempString = TempString & "00,10,"
                Case SRMType.SRM
                    TempString = TempString & "01,11,"
                Case SRMType.TxOff
                    TempString = TempString & "01,12,"
                Case SRMType.TXToggle
                    TempString = TempString & "01,13,"
            End Select
        End If
        TempString = TempString & NewStaticData.VendorID & "*"
        TempString = TempString & CalcNMEAChkSum(TempString)
        Return TempString
    End Function


    ''' <summary>
    ''' Only the vessel type is sent, and the eight fields after it are left empty.
    ''' </summary>
    Public Function ComposeNMEAVSD(ByVal NewStaticData As StaticData) As String
        Dim TempString As String = ""
        TempString = TempString & "$AIVSD,"
        TempString = TempString & NewStaticData.VesselType & ",,,,,,,,*"
        TempString = TempString & CalcNMEAChkSum(TempString)
        Return TempString
    End Function

    ''' <summary>
    ''' A value made entirely of "@" counts as unset and is shown as blank. A set vendor ID has its
    ''' trailing "@" padding trimmed.
    ''' </summary>
    Private Sub UpdateStaticDataDisplay()
        Dim SelIndex As Integer
        If CurrentStaticData.Name = "@@@@@@@@@@@@@@@@@@@@" Then
            MaskedTextBoxName.Text = ""
        Else
            MaskedTextBoxName.Text = CurrentStaticData.Name
        End If
        If CurrentStaticData.CallSign = "@@@@@@@" Then
            MaskedTextBoxCallSign.Text = ""
        Else
            MaskedTextBoxCallSign.Text = CurrentStaticData.CallSign
        End If
        If CurrentStaticData.VendorID = "@@@@@@@" Then
            MaskedTextBoxVendor.Text = ""
        Else
            MaskedTextBoxVendor.Text = CurrentStaticData.VendorID
            MaskedTextBoxVendor.Text = MaskedTextBoxVendor.Text.TrimEnd("@")
        End If

        MaskedTextBoxDimA.Text = CurrentStaticData.DimensionA
        MaskedTextBoxDimB.Text = CurrentStaticData.DimensionB
        MaskedTextBoxDimC.Text = CurrentStaticData.DimensionC
        MaskedTextBoxDimD.Text = CurrentStaticData.DimensionD
        MaskedTextBoxMMSI.Text = CurrentStaticData.MMSI
        ' A programmed MMSI locks the box and shows the info button. An all-zero MMSI lets the
        ' user type a new one.
        If (CurrentStaticData.MMSI <> "000000000") Then
            MaskedTextBoxMMSI.Enabled = False
            ToolTip1.SetToolTip(MaskedTextBoxMMSI, "MMSI is already set, change not possible")
            ButtonMMSIInfo.Enabled = True
            ButtonMMSIInfo.Visible = True
        Else
            MaskedTextBoxMMSI.Enabled = True
            ToolTip1.SetToolTip(MaskedTextBoxMMSI, "Enter MMSI (9 digits)")
            ButtonMMSIInfo.Enabled = False
            ButtonMMSIInfo.Visible = False
        End If

        Select Case CurrentStaticData.SRMConfig
            Case SRMType.NoSwitch
                RadioButtonSWNone.Checked = True
            ' An SRM switch forces the switch LED function and greys out the LED group. Leaving
            ' SRM re-enables that group only through RadioButtonSWSRM_CheckedChanged.
            Case SRMType.SRM
                RadioButtonSWSRM.Checked = True
                GroupBoxLEDFn.Enabled = False
                RadioButtonLED_SW.Checked = True
            Case SRMType.TxOff
                RadioButtonSWTXOff.Checked = True
            Case SRMType.TXToggle
                RadioButtonToggleTX.Checked = True
        End Select
        ' This reads the radio button rather than SRMConfig, so the LED mode from the unit is
        ' applied only when SRM is not selected.
        If RadioButtonSWSRM.Checked = False Then
            Select Case CurrentStaticData.LEDConfig
                Case BlueLEDType.SwitchFunction
                    RadioButtonLED_SW.Checked = True
                Case BlueLEDType.RX_TrafficFunction
                    RadioButtonLED_RX.Checked = True
            End Select
        End If

        ' The vessel type number is matched by prefix against the combo box items, and nothing is
        ' selected if no item matches.
        SelIndex = ComboBoxVesselType.FindString(CurrentStaticData.VesselType)
        If SelIndex <> -1 Then ComboBoxVesselType.SelectedIndex = SelIndex
    End Sub

    ''' <summary>
    ''' This enforces the same rule as the display: SRM always uses the switch LED function, and the
    ''' user can choose the LED mode only for the other switch types.
    ''' </summary>
    Private Sub RadioButtonSWSRM_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonSWSRM.CheckedChanged
        If RadioButtonSWSRM.Checked = True Then
            RadioButtonLED_SW.Checked = True
            GroupBoxLEDFn.Enabled = False
        Else
            GroupBoxLEDFn.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The queries have fixed, precomputed checksums, and their replies are handled later by the
    ''' parsers. If any send throws, both timers are stopped and the port is closed before the error
    ''' is shown.
    ''' </summary>
    Private Sub GetStaticData()
        If SerialPort1.IsOpen Then
            Try
                SendCommand("$DUAIQ,SSD*20")
                SendCommand("$DUAIQ,010*55")
                SendCommand("$DUAIQ,SRM*28")
                SendCommand("$DUAIQ,VSD*25")
                SendCommand("$DUAIQ,VEN*39")
            Catch ex As Exception
                TimerStartup.Stop()
                TimerConnectionTimeout.Stop()
                SerialDisconnect()
                MessageBox.Show("Communication error. " + ex.Message + " Please use a different port.", "proAIS", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Each event sets a tick or a cross on the matching diagnostic picture. An event not listed
    ''' changes nothing.
    ''' </summary>
    Private Sub UpdateDiagStatus(ByVal DiagEvent As DiagState)
        Select Case DiagEvent
            Case DiagState.GPS_OK
                PictureBoxDiagGPS.Image = My.Resources.diagtick
            Case DiagState.GPS_BAD
                PictureBoxDiagGPS.Image = My.Resources.diagcross
            Case DiagState.MMSI_OK
                PictureBoxDiagMMSI.Image = My.Resources.diagtick
            Case DiagState.MMSI_BAD
                PictureBoxDiagMMSI.Image = My.Resources.diagcross
            Case DiagState.RX_OK
                PictureBoxDiagRx.Image = My.Resources.diagtick
            Case DiagState.RX_BAD
                PictureBoxDiagRx.Image = My.Resources.diagcross
            Case DiagState.TX_OK
                PictureBoxDiagTx.Image = My.Resources.diagtick
            Case DiagState.TX_BAD
                PictureBoxDiagTx.Image = My.Resources.diagcross
        End Select
    End Sub

    ''' <summary>
    ''' The replies to these two queries are handled by the SWF and SNO branches of ParsePSRTString.
    ''' </summary>
    Sub GetSwVersions()
        If SerialPort1.IsOpen Then
            SendCommand("$DUAIQ,SWF*26")
            SendCommand("$DUAIQ,SNO*36")
        End If
    End Sub

    ''' <summary>
    ''' The query is sent only when the port is open and the user confirms, and the button is
    ''' disabled so it is not sent twice.
    ''' </summary>
    Private Sub ButtonGPSGetVer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonGPSGetVer.Click
        Dim UBVResult As DialogResult
        UBVResult = MessageBox.Show("This will result in temporary loss of GPS fix. Do you want to continue?", "proAIS", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
        If ((SerialPort1.IsOpen) And (UBVResult = Windows.Forms.DialogResult.OK)) Then
            SendCommand("$DUAIQ,UBV*25")
            ButtonGPSGetVer.Enabled = False
        End If
    End Sub

    Private Sub TimerDiagnostics_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerDiagnostics.Elapsed
        ' The Static counter keeps its value between ticks. LED is polled on every tick, while ADC
        ' is polled every second tick, along with TXS when the firmware revision is 6 or higher.
        Static DiagnosticsTick As Integer = 0
        If SerialPort1.IsOpen Then
            Try
                SendCommand("$DUAIQ,LED*29")
                DiagnosticsTick += 1
                If DiagnosticsTick = 2 Then
                    SendCommand("$DUAIQ,ADC*22")
                    If (CurrentVersionInfo.AISSWVerRev >= 6) Then
                        SendCommand("$DUAIQ,TXS*3B")
                    End If
                    DiagnosticsTick = 0
                End If

            Catch ex As Exception
            End Try

            LabelNumRXA.Text = CurrentStatistics.NumRXA
            LabelnumRXB.Text = CurrentStatistics.NumRXB
            LabelNumTXA.Text = CurrentStatistics.NumTXA
            LabelNumTXB.Text = CurrentStatistics.NumTXB
        End If
    End Sub

    Public Sub UpdateADCDisplay()
        Dim VoltageDecimal As Decimal
        ' Each raw reading is multiplied by a fixed factor and rounded to two places. For example,
        ' a 12 V reading of 168 gives 12.00864, shown as "12.01 V".
        VoltageDecimal = CurrentADCValues.PSU12V * 0.07148
        Label12VPSU.Text = Math.Round(VoltageDecimal, 2) & " V"
        VoltageDecimal = CurrentADCValues.PSU6V * 0.028123
        Label6VPSU.Text = Math.Round(VoltageDecimal, 2) & " V"
        VoltageDecimal = CurrentADCValues.PSU3V3 * 0.01289
        Label3V3PSU.Text = Math.Round(VoltageDecimal, 2) & " V"
        LabelRSSIRx1.Text = CurrentADCValues.RSSIRx1
        LabelRSSIRx2.Text = CurrentADCValues.RSSIRx2
        LabelTXFwdPwr.Text = CurrentADCValues.ForwardPwr
        LabelTxRevPwr.Text = CurrentADCValues.ReversePwr
    End Sub

    Public Sub UpdateTxStatusDisplay(ByVal StatusCode As Integer)
        ' Any non-enabled code shows a red LED and "Disabled". A code not listed leaves the
        ' previous reason text in place.
        If StatusCode = TxDisableState.TxEnabled Then
            LabelTxStatus.Text = "Enabled"
            LabelTxStatusReason.Text = ""
            PictureTxStatusLED.Image = My.Resources.LED_green

        Else
            PictureTxStatusLED.Image = My.Resources.LED_red
            LabelTxStatus.Text = "Disabled"
            Select Case StatusCode
                Case TxDisableState.WaitFirstTx
                    LabelTxStatusReason.Text = "Waiting for first transmission or GPS fix"
                Case TxDisableState.SecSwichDisable
                    LabelTxStatusReason.Text = "Disabled by external switch"
                Case TxDisableState.PriSwitchDisable
                    LabelTxStatusReason.Text = "Disabled by external switch or NMEA command"
                Case TxDisableState.MMSIDisableB
                    LabelTxStatusReason.Text = "Disabled as no MMSI programmed"
                Case TxDisableState.AlarmDisable
                    LabelTxStatusReason.Text = "Disabled due to active Alarm condition "
                Case TxDisableState.TestDisable
                    LabelTxStatusReason.Text = "Disabled as unit in test mode"
                Case TxDisableState.BSModeDisable
                    LabelTxStatusReason.Text = "Disabled as unit configured for RX only operation"
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Only the counters kept by this form are reset; nothing is sent to the unit.
    ''' </summary>
    Private Sub ButtonRstStats_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRstStats.Click
        CurrentStatistics.NumRXA = 0
        CurrentStatistics.NumRXB = 0
        CurrentStatistics.NumTXA = 0
        CurrentStatistics.NumTXB = 0
        LabelNumRXA.Text = "0"
        LabelnumRXB.Text = "0"
        LabelNumTXA.Text = "0"
        LabelNumTXB.Text = "0"
    End Sub


    ''' <summary>
    ''' Cancelling or an empty file name leaves logging off. On success a header line is written,
    ''' SerialLogState is set, and only the stop button is left enabled, so StopSerialLog always
    ''' follows a start.
    ''' </summary>
    Private Sub ButtonStartLogSerial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStartLogSerial.Click
        Dim SaveFileResult As DialogResult
        SaveFileDialogSerial.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        SaveFileDialogSerial.Filter = "txt files (*.txt)|*.txt"
        SaveFileDialogSerial.RestoreDirectory = True
        SaveFileResult = SaveFileDialogSerial.ShowDialog()
        If (SaveFileResult = Windows.Forms.DialogResult.OK) Then
            If SaveFileDialogSerial.FileName <> "" Then
                serialLogStream = SaveFileDialogSerial.OpenFile()
                serialLogStreamWriter = New StreamWriter(serialLogStream)
                serialLogStreamWriter.WriteLine("proAIS Log started " & Now() & vbCrLf)
                SerialLogState = True
                ButtonStopLogSerial.Enabled = True
                ButtonStartLogSerial.Enabled = False
            End If
        End If
    End Sub

    Private Sub ButtonStopLogSerial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStopLogSerial.Click
        StopSerialLog()
    End Sub

    ''' <summary>
    ''' SerialLogState is cleared first so that no more log lines are written while the file closes.
    ''' The writer is flushed before the stream so its buffered text reaches the file.
    ''' </summary>
    Private Sub StopSerialLog()
        SerialLogState = False
        serialLogStreamWriter.WriteLine(vbCrLf & "proAIS Log stopped " & Now())
        serialLogStreamWriter.Flush()
        serialLogStream.Flush()
        serialLogStream.Close()
        ButtonStopLogSerial.Enabled = False
        ButtonStartLogSerial.Enabled = True
    End Sub

    ''' <summary>
    ''' Field 2 is read as a numeric alarm ID and field 3 is passed on as text, and then the alarm
    ''' display is redrawn.
    ''' </summary>
    Private Sub ParseAIALRString(ByVal AIALRSentence As String())
        UpdateAlarm(Val(AIALRSentence(2)), AIALRSentence(3))
        UpdateAlarmDisplay()
    End Sub

End Class
