' Declares the main window's controls and form-level state as fields: a serial connection with
' connect and disconnect buttons, serial logging and manual send, GPS readouts, diagnostics, and
' editable static settings with update buttons. It also declares two timers, plus fields for log
' writing, log replay, the update sequence, pause state and the bootloader baud rate. Nothing in
' this part runs code; it only holds state that the class's methods share. Declaring the controls
' WithEvents lets any method of FormMain bind to their events through a Handles clause, without
' calling AddHandler.
Imports System.Threading
Imports System.Math
Imports System.IO.Ports
Imports ZedGraph
Imports System.IO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' The chosen entry here is the port name the connection is meant to use, so it matters most
    ''' before ButtonConnect is pressed.
    ''' </summary>
    Friend WithEvents ComboBoxCOMPort As System.Windows.Forms.ComboBox
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConnectionStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ButtonConnect As System.Windows.Forms.Button
    Friend WithEvents ButtonDisconnect As System.Windows.Forms.Button
    ''' <summary>
    ''' The DataReceived event of a SerialPort is raised on a thread-pool thread, so a handler must
    ''' marshal through Invoke or BeginInvoke before it touches any control declared here.
    ''' </summary>
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents OpenFileDialogUpdate As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialogSerial As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label26 As System.Windows.Forms.Label
    ''' <summary>
    ''' The field shares its name with the TabControl type, so inside FormMain the bare name
    ''' TabControl means this field, and the type has to be written fully qualified, as it is on
    ''' this line.
    ''' </summary>
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents SerialTab As System.Windows.Forms.TabPage
    Friend WithEvents ButtonSerialSend As System.Windows.Forms.Button
    Friend WithEvents LabelSerialEntry As System.Windows.Forms.Label
    Friend WithEvents TextBoxSerialEntry As System.Windows.Forms.TextBox
    Friend WithEvents ButtonStopLogSerial As System.Windows.Forms.Button
    Friend WithEvents ButtonStartLogSerial As System.Windows.Forms.Button
    Friend WithEvents GPSTab As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelSVInUse As System.Windows.Forms.Label
    Friend WithEvents LabelGPSLong As System.Windows.Forms.Label
    Friend WithEvents LabelGPSLat As System.Windows.Forms.Label
    Friend WithEvents LabelGPSFix As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents LabelGPSUTC As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents LabelGPSSOG As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents LabelGPSCOG As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents LabelSVInView As System.Windows.Forms.Label
    Friend WithEvents LabelSVInViewData As System.Windows.Forms.Label
    Friend WithEvents LabelSVInUseData As System.Windows.Forms.Label
    Friend WithEvents DiagnosticsTab As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanelStatus As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelRXReport As System.Windows.Forms.Label
    Friend WithEvents LabelMMSIValid As System.Windows.Forms.Label
    Friend WithEvents LabelTXReport As System.Windows.Forms.Label
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents StaticTab As System.Windows.Forms.TabPage
    Friend WithEvents GroupBoxSRM As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonSWTXOff As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSWNone As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSWSRM As System.Windows.Forms.RadioButton
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxVesselType As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' A MaskedTextBox may include prompt or literal characters in its Text, depending on
    ''' TextMaskFormat, so code reading these boxes must allow for the mask.
    ''' </summary>
    Friend WithEvents MaskedTextBoxVendor As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MaskedTextBoxMMSI As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MaskedTextBoxCallSign As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MaskedTextBoxName As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MaskedTextBoxDimD As System.Windows.Forms.MaskedTextBox
    Friend WithEvents MaskedTextBoxDimC As System.Windows.Forms.MaskedTextBox
    Friend WithEvents ButtonRstStats As System.Windows.Forms.Button
    Friend WithEvents TextBoxConsole As System.Windows.Forms.TextBox
    Friend WithEvents GroupBoxLEDFn As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonLED_RX As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonLED_SW As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBoxALM_OPT As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonALM_ACTIVE As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonALM_ALL As System.Windows.Forms.RadioButton
    Friend WithEvents ColumnHeaderVendor As System.Windows.Forms.ColumnHeader
    Friend WithEvents ButtonUpdateALM As System.Windows.Forms.Button
    Friend WithEvents LabelSaveReminder As System.Windows.Forms.Label
    Friend WithEvents OpenLogFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread unless SynchronizingObject is
    ''' set, so control updates from its handler need the same marshalling as the serial port.
    ''' </summary>
    Friend WithEvents TimerFileRead As System.Timers.Timer
    Friend WithEvents GroupBoxGPSRate As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonGPSRateHigh As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonGPSRateLow As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonUpdateGPSRate As System.Windows.Forms.Button
    Friend WithEvents ForceConnectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelPlayBackMode As System.Windows.Forms.Label
    Friend WithEvents GroupBoxPWR As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonUpdateTxPWR As System.Windows.Forms.Button
    Friend WithEvents RadioButtonPWR12W As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonPWR2W As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBoxTxStatus As System.Windows.Forms.GroupBox
    Friend WithEvents LabelTxStatus As System.Windows.Forms.Label
    Friend WithEvents PictureTxStatusLED As System.Windows.Forms.PictureBox
    Friend WithEvents LabelTxDisableReason As System.Windows.Forms.Label
    Friend WithEvents LabelTxStatusReason As System.Windows.Forms.Label
    Friend WithEvents RadioButtonGPSOff As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBoxSRMText As System.Windows.Forms.GroupBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents RadioButtonSRMCustom As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSRMDefault As System.Windows.Forms.RadioButton
    Friend WithEvents MaskedTextBoxSRMText As System.Windows.Forms.MaskedTextBox
    Friend WithEvents ButtonUpdateSRMText As System.Windows.Forms.Button
    Friend WithEvents GroupBoxSAR As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonSARDisable As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonSAREnable As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonUpdateSAR As System.Windows.Forms.Button
    Friend WithEvents Label43 As System.Windows.Forms.Label
    ''' <summary>
    ''' The Value of a NumericUpDown is a Decimal, so it must be converted explicitly before it is
    ''' used as an integer setting.
    ''' </summary>
    Friend WithEvents NumericUpDownSAR As System.Windows.Forms.NumericUpDown
    ''' <summary>
    ''' This is the same timer type as TimerFileRead, so its Elapsed handler has the same threading
    ''' rule.
    ''' </summary>
    Friend WithEvents TimerSWUpdate As System.Timers.Timer

    ''' <summary>
    ''' Dim at class level declares a Private field. This stream and the writer below it are Nothing
    ''' until logging starts, so any code that writes or closes them must first check for Nothing.
    ''' </summary>
    Dim serialLogStream As FileStream                   'File stream
    Dim serialLogStreamWriter As StreamWriter           'StreamWriter (text writer)
    ''' <summary>
    ''' This array stays Nothing until an update file is loaded, so a step that indexes it before
    ''' the load would fail.
    ''' </summary>
    Dim UpdateHex() As String                           'Stores an array containing the update file.
    ''' <summary>
    ''' This field starts at the default value of UpdateState, so the first step of an update is
    ''' whatever state that default is, unless the field is assigned first.
    ''' </summary>
    Dim NextUpdateState As UpdateState                  'Stores the next state of the update progress.
    ''' <summary>
    ''' This is a Boolean field, so it reads False until a connection succeeds, and nothing declared
    ''' here resets it once it is True.
    ''' </summary>
    Dim HasConnected As Boolean                         'Stores whether the device has had a successful connection during this run of the application.
    ''' <summary>
    ''' This is the only Public field here, so code outside the form can read or change the pause
    ''' state directly.
    ''' </summary>
    Public SerialPauseState As PauseState               'Stores the state of the rs422 pause (finite state machine) required to get the update function working.
    ''' <summary>
    ''' A Const without a modifier in a class is Private and fixed at compile time, so switching to
    ''' the bootloader always uses 38400 rather than a value the user picked.
    ''' </summary>
    Const BOOTLOADER_BAUD_RATE As Integer = 38400       'This is the baud rate needed for the ARM bootloader.
    ''' <summary>
    ''' This reader is Nothing until a log file is opened for replay, and it has to be closed to
    ''' release the file.
    ''' </summary>
    Dim log_sr As StreamReader                          'Input file logging stream (for replay)

End Class
