' Keeps the main form's state for its lifetime: GPS fix, satellite and ADC readings, serial
' logging, baud and alarm settings, update mode and statistics. The constructor builds the
' designer controls, and Dispose releases the component container before the base form.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Private CurrentStaticData As New StaticData
    Private CurrentGPSFixData As New GPSFixData
    ''' <summary>
    ''' VB array bounds are upper indexes, so this holds 17 entries, 0 through 16.
    ''' </summary>
    Private CurrentGSVData(16) As GPSGSVData
    Private CurrentGSAData(12) As String
    Private NumSVInView As Integer = 0
    Private NumSVInUse As Integer = 0
    Private SelectedComPort As String = ""
    Private SerialLogState As Boolean = False
    ''' <summary>
    ''' Three parallel arrays of 14 entries each; index n gives one alarm's number, name and state
    ''' together.
    ''' </summary>
    Private AlarmNum(13) As Integer, AlarmName(13) As String, AlarmState(13) As Boolean
    Private CurrentVersionInfo As New VersionInfo
    Private CurrentUpdateState As UpdateState = UpdateState.NotInUpdateMode
    Private GPSList As New ZedGraph.PointPairList()
    Private ConnectCount As Integer = 0
    Private StartupMessageCount As Integer = 0

    Private VDLConv As New VDL
    Private VesselList As New VesselCollection


    Private SerialTextBuffer As New ArrayList

    Private CurrentADCValues As New ADCValues

    Private BaudRates() As String = {"4800", "9600", "19200", "38400", "115200"}

    ''' <summary>
    ''' Indexes 0 to 2 are empty; index 3 gives "4800" up to index 7 giving "115200".
    ''' </summary>
    Private BaudLookUp() As String = {"", "", "", "4800", "9600", "19200", "38400", "115200"}

    Private CurrentBaudSettings As New BaudSettings

    Private AllowBaudDetect As Boolean = True

    Private CurrentStatistics As New Statistics

    Private TX_TimeoutFlag As Boolean = True


    Private FileReadMode As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit dispose, not during finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

End Class
