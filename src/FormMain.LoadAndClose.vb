' Sets up the main window on load, polls the connected unit during startup, and shuts down the
' serial link, timers and logs on close. Loading hides some controls, moves group boxes, probes
' each serial port to fill the port list, starts the vessel timers and initializes alarms and the
' GPS chart. The startup timer asks for static data and software versions on each tick until an
' MMSI arrives or a bypass applies, then marks the connection and enables the tabs.
Imports System.IO.Ports
Imports System.Threading

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Public Shared ListMutex As New Mutex

    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '****************************************************** these are turned off temperarily, turn back on in V2.0**********
        Me.MaskedTextBoxVendor.Visible = False
        LabelVendorID.Visible = False
        GroupBoxSRM.Visible = True

        Me.GroupBoxLEDFn.Visible = False

        Me.TabControl.TabPages.Remove(UpdateTab)

        '****************************************************** these are turned off temperarily, turn back on in V2.0**********
        Me.GroupBoxCmdTx.Visible = False
        Me.GroupBoxCmdSRM.Visible = False

        'moved because some screen resolutions hide some of the upper groupboxes
        GroupBoxBaud.Location = New Point(23, 15)
        GroupBoxALM_OPT.Location = New Point(23, 163)
        GroupBoxGPSRate.Location = New Point(294, 15)

        RadioButtonToggleTX.Visible = False
        RadioButtonSWTXOff.Checked = True

        LabelGreenLED.Text = "STATUS"
        LabelBlueLED.Text = "TX OFF"
        LabelBlueLED.Location = New Point(179, 27)
        LabelSaveReminder.Location = New Point(523, 316)
        LabelSaveReminder.Visible = True

        ' A port that throws on opening is still listed, tagged as in use. After the loop,
        ' SerialPort1.PortName is left as the last port tried.
        For Each sp As String In My.Computer.Ports.SerialPortNames
            Try
                'Scan for available ports
                SerialPort1.PortName = sp
                SerialPort1.Open()
                SerialPort1.Close()
                ComboBoxCOMPort.Items.Add(sp)
            Catch ex As Exception
                ComboBoxCOMPort.Items.Add(sp & " (in use)")
            End Try
        Next

        ' The first port becomes the default choice; with no ports, nothing is selected.
        If ComboBoxCOMPort.Items.Count > 0 Then
            ComboBoxCOMPort.SelectedIndex = 0
        End If

        TimerGPSLock.AutoReset = True


        TimerVesselsUpdate.Enabled = True
        TimerVesselsUpdate.AutoReset = True


        TimerAgeVessels.AutoReset = True
        TimerAgeVessels.Enabled = True

        InitAlarms()
        GPSChartInit(ZedGraphControlGPS)

        ' Serial handling starts unpaused.
        SerialPauseState = PauseState.Play

        ' The menu check mirrors the saved setting for beeping on transmission.
        BeepOnAISTransmissionToolStripMenuItem.Checked = My.Settings.BeepOnTxEnabled

    End Sub

    Private Sub TimerStartup_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerStartup.Elapsed

        GetStaticData()
        GetSwVersions()

        ' All three conditions are evaluated, because VB's And does not short-circuit. File-read
        ' mode or a forced connection skips the retry wait.
        If CurrentStaticData.MMSI = "" And FileReadMode = False And ForceConnectionToolStripMenuItem.Checked = False Then
            'retry unit communication until timeout
            If StartupMessageCount > 4 Then
                SerialDisconnect()

                TimerStartup.Enabled = False

                MessageBox.Show("Can't communicate with unit on " & SelectedComPort & ". Please check data connections.", "proAIS", MessageBoxButtons.OK, MessageBoxIcon.Information)

                StartupMessageCount = 0

            End If
            ' This runs after the reset too, so a failed attempt leaves the count at 1 rather than
            ' 0.
            StartupMessageCount = StartupMessageCount + 1
        Else
            TimerStartup.Enabled = False

            ConnectionStatusLabel.Text = "Connected"
            ToolStripProgressBarConnection.Visible = False
            ' Switches the progress bar back to block style after the connection succeeds.
            ToolStripProgressBarConnection.Style = ProgressBarStyle.Blocks
            Me.TabControl.Enabled = True
            StartupMessageCount = 0

        End If

    End Sub

    Private Sub FormMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Under Mono the close validates every child control; an MMSI box without nine digits must not keep the program open.
        e.Cancel = False

        If SerialPort1.IsOpen Then
            Try

                SerialPort1.Close()

                ' Lets queued events run and gives the port 250 ms to release before teardown
                ' continues.
                Application.DoEvents()
                System.Threading.Thread.Sleep(250)

            Catch ex As Exception

            End Try

        End If

        TimerFileRead.Enabled = False
        TimerVesselsUpdate.Enabled = False
        TimerAgeVessels.Enabled = False
        TimerDiagnostics.Enabled = False
        TimerSRM.Enabled = False
        TimerStartup.Enabled = False
        TimerConnectionTimeout.Enabled = False
        TimerGPSLock.Enabled = False
        TimerSWUpdate.Enabled = False

        ' Both closes share one Try, so an exception from the first skips the second and is
        ' ignored.
        Try
            serialLogStream.Close()
            log_sr.Close()
        Catch ex As Exception

        End Try

    End Sub

End Class
