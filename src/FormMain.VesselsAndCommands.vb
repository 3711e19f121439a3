' Decodes incoming AIS VDL messages into a shared vessel list and a message log, redraws and ages
' that vessel list on timers, and turns control clicks into $PSRT command sentences for the
' attached transponder. HandleVDMMessage writes VesselList under ListMutex, TimerAgeVessels flips
' each entry's Display flag under the same mutex, and TimerVesselsUpdate copies the displayed
' entries into ListViewDblBufferOther under it too. The sub-item order built there fixes the
' column numbers that ListViewItemComparer sorts by. Every command handler sends the same fixed
' unlock sentence just before its own sentence. Opening a log file replaces the serial feed, with
' TimerFileRead pushing one line per tick into HandleSerialRx until the file ends.
Imports System.IO
Imports System
Imports System.Windows.Forms
Imports proAIS.VDL
Imports System.Threading

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    'Delegate definition 
    Public Delegate Sub RxDataHandler(ByVal RxData As String)

    ''' <summary>
    ''' Dispatches one decoded sentence by AIS message ID. Position reports (1 to 3, 4, 18, 21)
    ''' create or replace a Vessel keyed by MMSI. Static reports (5, 24) only patch Name, CallSign
    ''' or VendorID onto a vessel already in the list. Text messages (8, 12, 14) are appended as
    ''' rows to ListViewDblBufferMsg. ID 19 and any ID not listed fall through with no effect.
    ''' numVDLfillbits is used only by the parsers for types 8 and 14.
    ''' </summary>
    Public Sub HandleVDMMessage(ByVal MessageID As Integer, ByVal VDLSentence As String, ByVal numVDLfillbits As Integer)
        Dim myvdm1 As New VDLMsg1
        Dim myvdm4 As New VDLMsg4
        Dim myvdm5 As New VDLMsg5
        Dim myvdm8 As New VDLMsg8
        Dim myvdm12 As New VDLMsg12
        Dim myvdm14 As New VDLMsg14
        Dim myvdm18 As New VDLMsg18
        Dim myvdm21 As New VDLMsg21
        Dim myvdm24 As VDLMsg24

        Select Case MessageID
            Case 1, 2, 3
                ' Every branch uses the same two steps: VDLStringToBin turns the sentence payload
                ' into a bit string, and the ParseMessageN for that type reads its fields from it.
                myvdm1 = VDLConv.ParseMessage1(VDLConv.VDLStringToBin(VDLSentence))
                ' Lat and Lon reach the constructor as strings through CStr, while COG and SOG are
                ' passed as parsed.
                Dim v1 = New Vessel(myvdm1.MMSI, myvdm1.COG, myvdm1.SOG, CStr(myvdm1.Lat), CStr(myvdm1.Lon))
                v1.AISClass = "A"
                ' A report without an MMSI cannot be keyed, so it is dropped and the list is left
                ' unchanged.
                If v1.MMSI IsNot Nothing Then
                    Dim key As String = v1.MMSI
                    ' The lookup by key gives an entry whose IsEmpty is True when no vessel has
                    ' this MMSI. That choice decides between Add and replace-at-index.
                    If VesselList.Item(key).IsEmpty Then
                        'New vessel to add to the list
                        If CurrentGPSFixData.Fixed Then
                            ' Distance from own position is worked out only while the local GPS
                            ' has a fix. Without one, the object keeps whatever distance its
                            ' constructor gives.
                            v1.CalcMyDistance(CurrentGPSFixData.DecimalLat, CurrentGPSFixData.DecimalLong)
                        End If
                        ' The mutex is held only around the write, so the two timer handlers never
                        ' enumerate VesselList while it is being changed.
                        ListMutex.WaitOne()
                        VesselList.Add(v1)
                        ListMutex.ReleaseMutex()
                    Else
                        'An existing vessel to update
                        Dim vesselindex As Integer = VesselList.GetIndex(v1.MMSI)
                        ' The stored entry is replaced by a new object, so only the fields copied
                        ' here survive from it: Name and CallSign, which come from static reports,
                        ' not from position reports. Every other field, Age and Display included,
                        ' is taken from the new object.
                        Dim oldVessel As Vessel = VesselList.Item(vesselindex)
                        v1.Name = oldVessel.Name
                        v1.CallSign = oldVessel.CallSign
                        If CurrentGPSFixData.Fixed Then
                            v1.CalcMyDistance(CurrentGPSFixData.DecimalLat, CurrentGPSFixData.DecimalLong)
                        End If
                        ListMutex.WaitOne()
                        ' Writing back at the index from GetIndex keeps the vessel in the same
                        ' list position.
                        VesselList.Item(vesselindex) = v1
                        ListMutex.ReleaseMutex()
                    End If
                End If
            Case 4
                'Base station report
                myvdm4 = VDLConv.ParseMessage4(VDLConv.VDLStringToBin(VDLSentence))
                ' Base station reports carry no course or speed, so COG and SOG are fixed at 0.
                Dim v4 = New Vessel(myvdm4.MMSI, 0, 0, CStr(myvdm4.Lat), CStr(myvdm4.Lon))
                v4.AISClass = "Base"
                If v4.MMSI IsNot Nothing Then
                    Dim key As String = v4.MMSI
                    If VesselList.Item(key).IsEmpty Then
                        'New base station to add to the list
                        If CurrentGPSFixData.Fixed Then
                            v4.CalcMyDistance(CurrentGPSFixData.DecimalLat, CurrentGPSFixData.DecimalLong)
                        End If
                        ListMutex.WaitOne()
                        VesselList.Add(v4)
                        ListMutex.ReleaseMutex()
                    Else
                        'An existing base station to update
                        Dim vesselindex As Integer = VesselList.GetIndex(v4.MMSI)
                        ' Nothing is copied from the old entry here, so the base station record is
                        ' fully replaced by the latest report.
                        If CurrentGPSFixData.Fixed Then
                            v4.CalcMyDistance(CurrentGPSFixData.DecimalLat, CurrentGPSFixData.DecimalLong)
                        End If
                        ListMutex.WaitOne()
                        VesselList.Item(vesselindex) = v4
                        ListMutex.ReleaseMutex()
                    End If
                End If
            Case 5
                'Static and voyage data report
                myvdm5 = VDLConv.ParseMessage5(VDLConv.VDLStringToBin(VDLSentence))
                Dim key As String = myvdm5.MMSI
                ' Static data for an MMSI not yet in the list is discarded. The vessel appears
                ' only after a position report, and its name arrives with the next type 5 after
                ' that.
                If Not VesselList.Item(key).IsEmpty Then
                    'This vessel exists in the vessel list
                    'Update its static data
                    Dim vesselindex As Integer = VesselList.GetIndex(myvdm5.MMSI)
                    ' The stored entry is read out, edited, and written back to the same index.
                    Dim UpdateVessel As Vessel = VesselList.Item(vesselindex)
                    UpdateVessel.Name = myvdm5.Name
                    UpdateVessel.CallSign = myvdm5.CallSign
                    ListMutex.WaitOne()
                    VesselList.Item(vesselindex) = UpdateVessel
                    ListMutex.ReleaseMutex()
                End If
            Case 8
                'Means message is a broadcast, so add it to the broadcast message list
                myvdm8 = VDLConv.ParseMessage8(VDLConv.VDLStringToBin(VDLSentence), numVDLfillbits)
                Dim listitem As ListViewItem = Nothing
                Dim listsubitems As ListViewItem.ListViewSubItem() = Nothing
                ' The time column shows the UTC of the latest GPS fix, not a time carried in the
                ' message.
                listitem = New ListViewItem(CurrentGPSFixData.UTC)
                ' The row text is the first column and the sub-items follow in column order: time,
                ' MMSI, message kind, message text.
                listsubitems = New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(listitem, myvdm8.MMSI), New ListViewItem.ListViewSubItem(listitem, "Broadcast Data"), New ListViewItem.ListViewSubItem(listitem, myvdm8.Data)}
                listitem.SubItems.AddRange(listsubitems)
                ListViewDblBufferMsg.Items.Add(listitem)
                ListViewDblBufferMsg.EnsureVisible(ListViewDblBufferMsg.Items.Count - 1) 'scroll to the most recently added broadcast
            Case 12
                myvdm12 = VDLConv.ParseMessage12(VDLConv.VDLStringToBin(VDLSentence))
                'Means message is an addressed message, so add it to the addressed message list
                Dim listitem As ListViewItem = Nothing
                Dim listsubitems As ListViewItem.ListViewSubItem() = Nothing
                listitem = New ListViewItem(CurrentGPSFixData.UTC)
                ' Addressed messages are logged the same way as broadcasts, but the view is not
                ' scrolled to the new row.
                listsubitems = New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(listitem, myvdm12.MMSI), New ListViewItem.ListViewSubItem(listitem, "Addressed SRM"), New ListViewItem.ListViewSubItem(listitem, myvdm12.SRMText)}
                listitem.SubItems.AddRange(listsubitems)
                ListViewDblBufferMsg.Items.Add(listitem)
            Case 14
                'Means message is a broadcast, so add it to the broadcast message list
                myvdm14 = VDLConv.ParseMessage14(VDLConv.VDLStringToBin(VDLSentence), numVDLfillbits)
                Dim listitem As ListViewItem = Nothing
                Dim listsubitems As ListViewItem.ListViewSubItem() = Nothing
                listitem = New ListViewItem(CurrentGPSFixData.UTC)
                listitem.ForeColor = Color.Red 'change the text colour to make the SRMs stand out better
                listsubitems = New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(listitem, myvdm14.MMSI), New ListViewItem.ListViewSubItem(listitem, "Broadcast SRM"), New ListViewItem.ListViewSubItem(listitem, myvdm14.SRMText)}
                listitem.SubItems.AddRange(listsubitems)
                ListViewDblBufferMsg.Items.Add(listitem)
                ListViewDblBufferMsg.EnsureVisible(ListViewDblBufferMsg.Items.Count - 1) 'scroll to the most recently added broadcast
            Case 18
                'Class B position report
                myvdm18 = VDLConv.ParseMessage18(VDLConv.VDLStringToBin(VDLSentence))
                ' Class B reports follow the same add-or-replace path as types 1 to 3. The replace
                ' branch also carries VendorID across, because only type 24 Part B sets it.
                Dim v18 = New Vessel(myvdm18.MMSI, myvdm18.COG, myvdm18.SOG, CStr(myvdm18.Lat), CStr(myvdm18.Lon))
                v18.AISClass = "B"
                If v18.MMSI IsNot Nothing Then
                    Dim key As String = v18.MMSI
                    If VesselList.Item(key).IsEmpty Then
                        'New vessel to add to the list
                        If CurrentGPSFixData.Fixed Then
                            v18.CalcMyDistance(CurrentGPSFixData.DecimalLat, CurrentGPSFixData.DecimalLong)
                        End If
                        ListMutex.WaitOne()
                        VesselList.Add(v18)
                        ListMutex.ReleaseMutex()
                    Else
                        'An existing vessel to update
                        Dim vessindex As Integer = VesselList.GetIndex(v18.MMSI)
                        Dim existingVessel As Vessel = VesselList.Item(vessindex)
                        v18.Name = existingVessel.Name
                        v18.CallSign = existingVessel.CallSign
                        v18.VendorID = existingVessel.VendorID
                        If CurrentGPSFixData.Fixed Then
                            v18.CalcMyDistance(CurrentGPSFixData.DecimalLat, CurrentGPSFixData.DecimalLong)
                        End If
                        ListMutex.WaitOne()
                        VesselList.Item(vessindex) = v18
                        ListMutex.ReleaseMutex()
                    End If
                End If
            ' Type 19 is accepted but does nothing.
            Case 19
            Case 21
                'Aid to Nav report
                myvdm21 = VDLConv.ParseMessage21(VDLConv.VDLStringToBin(VDLSentence))
                ' AtoN reports carry their own name, so Name is set from the message rather than
                ' copied from the old entry. Course and speed are fixed at 0.
                Dim v21 = New Vessel(myvdm21.MMSI, 0, 0, CStr(myvdm21.Lat), CStr(myvdm21.Lon))
                v21.Name = myvdm21.Name
                v21.AISClass = "AtoN"
                If v21.MMSI IsNot Nothing Then
                    Dim key As String = v21.MMSI
                    If VesselList.Item(key).IsEmpty Then
                        'New aid to navigation to add to the list
                        If CurrentGPSFixData.Fixed Then
                            v21.CalcMyDistance(CurrentGPSFixData.DecimalLat, CurrentGPSFixData.DecimalLong)
                        End If
                        ListMutex.WaitOne()
                        VesselList.Add(v21)
                        ListMutex.ReleaseMutex()
                    Else
                        'An existing aid to navigation to update
                        Dim vesselindex As Integer = VesselList.GetIndex(v21.MMSI)
                        If CurrentGPSFixData.Fixed Then
                            v21.CalcMyDistance(CurrentGPSFixData.DecimalLat, CurrentGPSFixData.DecimalLong)
                        End If
                        ListMutex.WaitOne()
                        VesselList.Item(vesselindex) = v21
                        ListMutex.ReleaseMutex()
                    End If
                End If
            ' Each type 24 part is handled alone as it arrives. Neither part creates a vessel, so
            ' both are ignored until a position report has added that MMSI.
            Case 24
                'Static Data report
                myvdm24 = VDLConv.ParseMessage24(VDLConv.VDLStringToBin(VDLSentence))
                Dim key As String
                ' Part 0 updates only the name, and part 1 updates call sign and vendor ID. Any
                ' other part number does nothing.
                Select Case myvdm24.ThisMessagePart
                    Case 0 'Part A
                        key = myvdm24.PartA.MMSI
                        If VesselList.Item(key).IsEmpty Then
                            'Vessel not yet in VesselList, so nothing to update at this stage
                        Else
                            'Type 24 Part A received and corresponding vessel already exists in VesselList, so name of vessel can be updated
                            Dim vesselindex As Integer = VesselList.GetIndex(myvdm24.PartA.MMSI)
                            Dim UpdateVessel As Vessel = VesselList.Item(vesselindex)
                            UpdateVessel.Name = myvdm24.PartA.Name
                            ListMutex.WaitOne()
                            VesselList.Item(vesselindex) = UpdateVessel
                            ListMutex.ReleaseMutex()
                        End If
                    Case 1 'Part B
                        key = myvdm24.PartB.MMSI 'Part B contains the vessel MMSI, so use it as the key for the vessel
                        If Not VesselList.Item(key).IsEmpty Then
                            'Type 24 Part B received and corresponding vessel already exists in VesselList, so call sign and vendor can be updated
                            Dim vesselindex As Integer = VesselList.GetIndex(myvdm24.PartB.MMSI)
                            Dim UpdateVessel As Vessel = VesselList.Item(vesselindex)
                            UpdateVessel.CallSign = myvdm24.PartB.CallSign
                            UpdateVessel.VendorID = myvdm24.PartB.VendorID
                            ListMutex.WaitOne()
                            VesselList.Item(vesselindex) = UpdateVessel
                            ListMutex.ReleaseMutex()
                        End If
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Column numbers follow the sub-item order built in TimerVesselsUpdate_Elapsed.
    ''' ListViewItemComparer compares columns 1, 2, 5, 6 and 8 (name, call sign, latitude,
    ''' longitude, class) as text and the rest (MMSI, SOG, COG, distance, vendor ID) as numbers. A
    ''' new comparer with the chosen column and order is installed after Sort, and assigning
    ''' ListViewItemSorter makes the control sort again with it.
    ''' </summary>
    Private Sub ListViewDblBufferOther_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListViewDblBufferOther.ColumnClick
        ' Static keeps the value between clicks. Starting at -1 means the first click on any
        ' column, column 0 included, counts as a new column and sorts ascending.
        Static LastColumnClicked As Integer = -1 'Initial column is 0 so set to -1

        ' Determine whether the column is the same as the last column clicked.
        If e.Column <> LastColumnClicked Then
            LastColumnClicked = e.Column
            ' Set the sort order to ascending by default.
            ListViewDblBufferOther.Sorting = SortOrder.Ascending
        Else
            ' Determine what the last sort order was and change it.
            If ListViewDblBufferOther.Sorting = SortOrder.Ascending Then
                ' A repeat click on the same column flips the order, so successive clicks go
                ' ascending, descending, ascending.
                ListViewDblBufferOther.Sorting = SortOrder.Descending
            Else
                ListViewDblBufferOther.Sorting = SortOrder.Ascending
            End If
        End If

        ' Call the sort method to manually sort.
        ListViewDblBufferOther.Sort()
        ' Set the ListViewItemSorter property to a new ListViewItemComparer
        ' object.
        ListViewDblBufferOther.ListViewItemSorter = New _
            ListViewItemComparer(e.Column, ListViewDblBufferOther.Sorting)
    End Sub

    Private Sub TimerVesselsUpdate_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerVesselsUpdate.Elapsed
        'This timer event fires periodically to get the current vessel info
        'and update it on the screen
        'Remember the top visible item on the listview before we clear and draw it again
        ' TopItem is Nothing when the view is empty, and that case is checked after the refill.
        Dim TopItem As ListViewItem = ListViewDblBufferOther.TopItem
        ' Clearing and refilling between BeginUpdate and EndUpdate stops the control from painting
        ' the half-built list.
        ListViewDblBufferOther.BeginUpdate()
        ListViewDblBufferOther.Items.Clear()

        ' The mutex is held for the whole enumeration so HandleVDMMessage and the aging timer
        ' cannot change VesselList mid-loop. It is released before EndUpdate triggers the repaint.
        ListMutex.WaitOne()
        For Each tempVessel As Vessel In VesselList
            ' Display is set by TimerAgeVessels_Elapsed. Hidden entries stay in VesselList but get
            ' no row.
            If tempVessel.Display Then
                'Create the top item and labels
                Dim listitem As ListViewItem = Nothing
                Dim listsubitems As ListViewItem.ListViewSubItem() = Nothing
                listitem = New ListViewItem(tempVessel.MMSI)
                ' This order fixes the column indexes: 0 MMSI, 1 Name, 2 CallSign, 3 SOG, 4 COG, 5
                ' latitude, 6 longitude, 7 Distance, 8 AISClass, 9 VendorID.
                ' ListViewItemComparer's text columns 1, 2, 5, 6 and 8 rely on it.
                listsubitems = New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(listitem, tempVessel.Name), New ListViewItem.ListViewSubItem(listitem, tempVessel.CallSign), New ListViewItem.ListViewSubItem(listitem, CStr(tempVessel.SOG)), New ListViewItem.ListViewSubItem(listitem, CStr(tempVessel.COG)), New ListViewItem.ListViewSubItem(listitem, tempVessel.LatDegrees), New ListViewItem.ListViewSubItem(listitem, tempVessel.LonDegrees), New ListViewItem.ListViewSubItem(listitem, CStr(tempVessel.Distance)), New ListViewItem.ListViewSubItem(listitem, tempVessel.AISClass), New ListViewItem.ListViewSubItem(listitem, tempVessel.VendorID)}
                listitem.Name = tempVessel.MMSI 'To allow the vessel to be found in the list later
                If tempVessel.AISClass = "B" Then listitem.ForeColor = Color.Blue 'Make Class B text blue
                listitem.SubItems.AddRange(listsubitems)
                ListViewDblBufferOther.Items.Add(listitem)
            End If
        Next
        ListMutex.ReleaseMutex()
        ListViewDblBufferOther.EndUpdate()
        ' Put the top visible item at the top of the list (otherwise jumping around)
        If Not TopItem Is Nothing Then
            ' Items.Find matches the item Name key, which was set to the MMSI, and TopItem.Text is
            ' that same MMSI, so the same vessel is found in the rebuilt rows. If that vessel is
            ' now hidden, nothing is found and the scroll position is not restored.
            Dim foundTop As ListViewItem() = ListViewDblBufferOther.Items.Find(TopItem.Text, False)
            If foundTop.Length > 0 Then
                'Scroll the listview back to the top visible item before it was cleared
                ListViewDblBufferOther.TopItem = foundTop(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ages every vessel by 4 per tick and hides it once Age passes 600. For example, a vessel at
    ''' Age 596 goes to 600 and stays shown, then to 604 and is still shown that tick. On the next
    ''' tick 604 is over 600, so Display turns False and Age stops growing. Entries are never
    ''' removed here. Only a newer report, which replaces the whole Vessel object, gives the vessel
    ''' a new Age.
    ''' </summary>
    Private Sub TimerAgeVessels_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerAgeVessels.Elapsed
        ListMutex.WaitOne()
        For Each AgedVessel As Vessel In VesselList
            If AgedVessel.Age <= 600 Then
                AgedVessel.Age += 4
                AgedVessel.Display = True
            Else
                AgedVessel.Display = False
            End If
        Next
        ListMutex.ReleaseMutex()
    End Sub

    Private Sub ButtonSilentEnable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSilentEnable.Click
        ' With the port closed the click does nothing at all, and the buttons and label keep their
        ' state.
        If SerialPort1.IsOpen Then
            ' These sentences are hard-coded with their checksum suffix after "*". Changing any
            ' field means computing a new suffix, for example with CalcNMEAChkSum as
            ' ButtonUpdateBaud_Click does.
            SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
            SendCommand("$PSRT,TRG,02,33*6A")
            ' Silent mode also disables ButtonSendSRM while the label reports the transmitter off.
            ' ButtonSilentDisable_Click restores both buttons.
            ButtonSilentEnable.Enabled = False
            ButtonSendSRM.Enabled = False
            ButtonSilentDisable.Enabled = True
            LabelSilentStatus.Text = "Silent mode enabled - transmitter off"
        End If
    End Sub

    Private Sub ButtonSilentDisable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSilentDisable.Click
        If SerialPort1.IsOpen Then
            SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
            SendCommand("$PSRT,TRG,02,00*6A")
            ButtonSilentEnable.Enabled = True
            ButtonSendSRM.Enabled = True
            ButtonSilentDisable.Enabled = False
            LabelSilentStatus.Text = "Silent mode disabled - transmitter on"
        End If
    End Sub

    ''' <summary>
    ''' Nothing is sent if the port is closed or the dialog is cancelled, and in both cases the
    ''' button stays enabled. After a send, the button stays disabled until TimerSRM next elapses,
    ''' which allows at most one trigger per timer interval.
    ''' </summary>
    Private Sub ButtonSendSRM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSendSRM.Click
        If SerialPort1.IsOpen Then
            'Give the chance to back out of sending an SRM
            Dim choice As DialogResult = MessageBox.Show("Please confirm transmission of Safety Related Broadcast", "Confirm SRM broadcast", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
            If choice = Windows.Forms.DialogResult.OK Then
                SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
                SendCommand("$PSRT,TRG,01,01*68")
                ButtonSendSRM.Enabled = False
                TimerSRM.Enabled = True
            End If
        End If
    End Sub

    Private Sub TimerSRM_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerSRM.Elapsed
        ' The timer turns itself off first so it acts as a one-shot. The next SRM click starts it
        ' again.
        TimerSRM.Enabled = False
        ButtonSendSRM.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds the SER sentence from the two baud combo boxes and sends it after the unlock
    ''' sentence. The sentence is built even with the port closed, but it is sent only when the port
    ''' is open.
    ''' </summary>
    Private Sub ButtonUpdateBaud_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdateBaud.Click
        Dim rs232rate As Integer
        Dim rs422rate As Integer
        Dim rs232ratebin, rs422ratebin As String
        Dim HexString As String
        Dim AISSetBaudString As String

        '$PSRT,SER,,,0000100110110010*hh<CR><LF>
        '              Binary sent MSB first
        '              1 - 0000= Do not save data
        '              2 - RS-232 baud rate control field 3 bits
        '              3 - 100 = default
        '              4 – RS-422 baud rate control field 3 bits
        '              5 - 110 = default

        rs232rate = ComboBoxRS232Baud.SelectedIndex + 3  ' Add 3 as the selected index starts at 0, but baud codes start at 3
        ' Combo index 0 becomes code 3. A three-bit field holds at most 7, so index 4 is the
        ' highest index that fits.
        rs422rate = ComboBoxRS422Baud.SelectedIndex + 3  ' Add 3 as the selected index starts at 0, but baud codes start at 3
        rs232ratebin = Bin.Conversion.IntToBin(rs232rate, 3)
        rs422ratebin = Bin.Conversion.IntToBin(rs422rate, 3)

        ' The pieces are four zero bits, the three-bit RS-232 code, "100", the three-bit RS-422
        ' code and "110". That gives 4+3+3+3+3 = 16 bits, which BinToHex turns into the hex field.
        HexString = "0000" & rs232ratebin & "100" & rs422ratebin & "110"
        HexString = Bin.Conversion.BinToHex(HexString) 'Convert to hex format

        AISSetBaudString = "$PSRT,SER,,," & HexString & "*"

        ' The checksum is computed on the text up to and including "*" and then appended after it.
        AISSetBaudString = AISSetBaudString & CalcNMEAChkSum(AISSetBaudString)

        If SerialPort1.IsOpen Then
            SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
            SendCommand(AISSetBaudString)
        End If
    End Sub

    ''' <summary>
    ''' Any change of ALM radio re-enables the update button. A successful update disables it again,
    ''' so each choice is sent once per change.
    ''' </summary>
    Private Sub RadioButtonALM_ALL_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonALM_ALL.CheckedChanged
        ButtonUpdateALM.Enabled = True
    End Sub

    Private Sub RadioButtonALM_ACTIVE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonALM_ACTIVE.CheckedChanged
        ButtonUpdateALM.Enabled = True
    End Sub

    Private Sub ButtonUpdateALM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdateALM.Click
        ' If the port is closed, nothing is sent and the button stays enabled so the update can be
        ' retried after connecting.
        If RadioButtonALM_ALL.Checked Then
            If SerialPort1.IsOpen Then
                SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
                SendCommand("$PSRT,ALM,0000*45")
                ButtonUpdateALM.Enabled = False
            End If
        ElseIf RadioButtonALM_ACTIVE.Checked Then
            If SerialPort1.IsOpen Then
                SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
                SendCommand("$PSRT,ALM,0001*44")
                ButtonUpdateALM.Enabled = False
            End If
        End If
    End Sub

    Private Sub ButtonUpdateGPSRate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdateGPSRate.Click
        ' Three fixed GER sentences match the three radio buttons. The button is disabled only
        ' after one of them is sent.
        If RadioButtonGPSRateLow.Checked Then
            If SerialPort1.IsOpen Then
                SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
                SendCommand("$PSRT,GER,00*55")
                ButtonUpdateGPSRate.Enabled = False
            End If
        ElseIf RadioButtonGPSRateHigh.Checked Then
            If SerialPort1.IsOpen Then
                SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
                SendCommand("$PSRT,GER,01*54")
                ButtonUpdateGPSRate.Enabled = False
            End If
        ElseIf RadioButtonGPSOff.Checked Then
            If SerialPort1.IsOpen Then
                SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
                SendCommand("$PSRT,GER,02*57")
                ButtonUpdateGPSRate.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Changing either rate radio re-enables ButtonUpdateGPSRate.
    ''' </summary>
    Private Sub RadioButtonGPSRateLow_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonGPSRateLow.CheckedChanged
        ButtonUpdateGPSRate.Enabled = True
    End Sub

    Private Sub RadioButtonGPSRateHigh_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonGPSRateHigh.CheckedChanged
        ButtonUpdateGPSRate.Enabled = True
    End Sub

    Private Sub RadioButtonPWR2W_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonPWR2W.CheckedChanged
        ButtonUpdateTxPWR.Enabled = True
    End Sub

    Private Sub RadioButtonPWR12W_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonPWR12W.CheckedChanged
        ButtonUpdateTxPWR.Enabled = True
    End Sub

    ''' <summary>
    ''' Sends one of two fixed PWR sentences chosen by the radio buttons, then disables the button
    ''' until either radio changes again.
    ''' </summary>
    Private Sub ButtonUpdateTxPWR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdateTxPWR.Click
        If RadioButtonPWR2W.Checked Then
            SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
            SendCommand("$PSRT,PWR,00*50")
            ButtonUpdateTxPWR.Enabled = False
        ElseIf RadioButtonPWR12W.Checked Then
            SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
            SendCommand("$PSRT,PWR,01*51")
            ButtonUpdateTxPWR.Enabled = False
        End If
    End Sub

    Private Sub ButtonUpdateSAR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdateSAR.Click
        If RadioButtonSAREnable.Checked Then
            SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
            Dim SARstring As String
            ' The spinner value is inserted as text after "RATE,18,". For example, 10 gives
            ' "$PSRT,RATE,18,10*" plus its checksum.
            SARstring = "$PSRT,RATE,18," & CStr(NumericUpDownSAR.Value)
            SARstring = SARstring & "*"
            SARstring = SARstring & CalcNMEAChkSum(SARstring)
            SendCommand(SARstring)
            ButtonUpdateSAR.Enabled = False
        ElseIf RadioButtonSARDisable.Checked Then
            SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
            ' Disabling sends the fixed rate value 1 with a precomputed checksum.
            SendCommand("$PSRT,RATE,18,1*13")
            ButtonUpdateSAR.Enabled = False
        End If
    End Sub

    Private Sub ButtonUpdateSRMText_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonUpdateSRMText.Click
        If RadioButtonSRMDefault.Checked Then
            SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
            SendCommand("$PSRT,STXT,00,MAYDAY MAYDAY   *22")
            MessageBox.Show("SRM text set to MAYDAY MAYDAY", "proAIS", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf RadioButtonSRMCustom.Checked Then
            ' Text of length 0 or 1 counts as too short. The default sentence is sent instead and
            ' the radio is switched back to default.
            If MaskedTextBoxSRMText.Text.Length <= 1 Then
                SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
                SendCommand("$PSRT,STXT,00,MAYDAY MAYDAY   *22")
                MessageBox.Show("Custom SRM text is too short", "proAIS", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Setting Checked raises RadioButtonSRMDefault_CheckedChanged, which enables the
                ' button. The disable at the end of this method runs afterwards, so the button
                ' still ends up disabled.
                RadioButtonSRMDefault.Checked = True
            Else
                Dim SRMstring As String
                ' Custom text is sent under code 01 and the default under 00. For example, "TEST"
                ' becomes "$PSRT,STXT,01,TEST*" plus its checksum.
                SRMstring = "$PSRT,STXT,01," & MaskedTextBoxSRMText.Text
                SRMstring = SRMstring & "*"
                SRMstring = SRMstring & CalcNMEAChkSum(SRMstring)
                SendCommand("$PSRT,012,,,(--QuaRk--)*4B") 'Send password
                SendCommand(SRMstring)
                MessageBox.Show("SRM text set to " & MaskedTextBoxSRMText.Text, "proAIS", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
        ' This runs for every branch, including when neither radio is checked and nothing was
        ' sent.
        ButtonUpdateSRMText.Enabled = False
    End Sub

    Private Sub RadioButtonSRMDefault_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonSRMDefault.CheckedChanged
        ButtonUpdateSRMText.Enabled = True
    End Sub

    Private Sub RadioButtonSRMCustom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonSRMCustom.CheckedChanged
        ButtonUpdateSRMText.Enabled = True
    End Sub

    Private Sub MaskedTextBoxSRMText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaskedTextBoxSRMText.TextChanged
        ButtonUpdateSRMText.Enabled = True
    End Sub

    Private Sub RadioButtonSAREnable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonSAREnable.CheckedChanged
        ButtonUpdateSAR.Enabled = True
    End Sub

    Private Sub RadioButtonSARDisable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonSARDisable.CheckedChanged
        ButtonUpdateSAR.Enabled = True
    End Sub

    Private Sub NumericUpDownSAR_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownSAR.ValueChanged
        ButtonUpdateSAR.Enabled = True
    End Sub

    Private Sub BeepOnAISTransmissionToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BeepOnAISTransmissionToolStripMenuItem.CheckedChanged
        ' The menu item's checked state is mirrored into the setting, and Save stores it so it
        ' applies on later runs.
        If BeepOnAISTransmissionToolStripMenuItem.Checked Then
            My.Settings.BeepOnTxEnabled = True
        Else
            My.Settings.BeepOnTxEnabled = False
        End If
        My.Settings.Save() 'Save this as a default
    End Sub

    ''' <summary>
    ''' Switches input from the serial port to a text log file. Connect and the COM port picker are
    ''' disabled, Disconnect is relabelled "Close file", and the controls that send commands are
    ''' disabled. Cancelling the dialog or getting an empty file name leaves everything unchanged.
    ''' </summary>
    Private Sub OpenLogFileToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenLogFileToolStripMenuItem.Click
        OpenFileDialogUpdate.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        OpenFileDialogUpdate.Filter = "text files (*.txt)|*.txt"
        OpenFileDialogUpdate.RestoreDirectory = True

        If OpenFileDialogUpdate.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If Not OpenFileDialogUpdate.FileName = "" Then
                ComboBoxCOMPort.Enabled = False
                ButtonConnect.Enabled = False
                ButtonDisconnect.Enabled = True
                ButtonDisconnect.Text = "Close file"

                ' FileReadMode is set before TimerFileRead starts, so it is already True when the
                ' first line is handled.
                FileReadMode = True

                'Begin reading the selected file
                log_sr = New StreamReader(OpenFileDialogUpdate.FileName)
                'timer will fire every x ms, at read and processing speed it will
                'handle data at a faster rate than the live feed
                TimerFileRead.Enabled = True
                ToolStripStatusLabelBaud.Text = "File input"
                OpenLogFileToolStripMenuItem.Enabled = False

                LabelPlayBackMode.Visible = True

                'GUI elements disabled when a data file is opened
                GroupBoxBaud.Enabled = False
                GroupBoxCmdTx.Enabled = False
                GroupBoxGPSRate.Enabled = False
                GroupBoxALM_OPT.Enabled = False
                GroupBoxCmdSRM.Enabled = False
                ButtonUpdateFile.Enabled = False
                ButtonSerialSend.Enabled = False
                ButtonUpdateStatic.Enabled = False
                ButtonGPSGetVer.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each tick reads one line and passes it to HandleSerialRx, the same path live serial data
    ''' takes. The read rate is therefore set by the timer interval.
    ''' </summary>
    Private Sub TimerFileRead_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerFileRead.Elapsed
        If Not log_sr.EndOfStream Then
            'Decode the next line
            HandleSerialRx(log_sr.ReadLine())
            ' TimerFileRead will continue to raise Elapsed events every x ms
        Else
            'End of file reached
            FileDisconnect()
            ' At end of stream FileDisconnect runs first, then the mode flag is cleared and the
            ' timer stopped, so no further tick reads from the finished reader.
            FileReadMode = False
            TimerFileRead.Enabled = False
        End If
    End Sub

End Class
