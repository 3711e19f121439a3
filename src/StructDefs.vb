''' <summary>
''' Very small, simple structure representing the various
''' ADC values of the proAIS.
''' </summary>
Public Structure ADCValues
    ''' <summary>
    ''' Forward power value
    ''' </summary>
    Public ForwardPwr As Integer

    ''' <summary>
    ''' Reverse power value
    ''' </summary>
    Public ReversePwr As Integer

    ''' <summary>
    ''' Channel 1 RSSI value
    ''' </summary>
    Public RSSIRx1 As Integer

    ''' <summary>
    ''' Channel 2 RSSI value
    ''' </summary>
    Public RSSIRx2 As Integer

    ''' <summary>
    ''' 3.3 volt PSU value
    ''' </summary>
    Public PSU3V3 As Integer

    ''' <summary>
    ''' 6 volt PSU value
    ''' </summary>
    Public PSU6V As Integer

    ''' <summary>
    ''' 12 volt PSU value
    ''' </summary>
    Public PSU12V As Integer
End Structure

''' <summary>
''' Structure to hold baud rate data gathered from the AIS
''' </summary>
Public Structure BaudSettings
    ''' <summary>
    ''' RS232 port baud rate
    ''' </summary>
    Public RS232Baud As Integer

    ''' <summary>
    ''' RS422 port baud rate
    ''' </summary>
    Public RS422Baud As Integer
End Structure

''' <summary>
''' Structure to hold the GPS fixed data sent by the GPS
''' </summary>
Public Structure GPSFixData
    ''' <summary>
    ''' Is the GPS receiving a proper fix?
    ''' </summary>
    Public Fixed As Boolean

    ''' <summary>
    ''' UTC value
    ''' </summary>
    Public UTC As String

    ''' <summary>
    ''' Latitude value
    ''' </summary>
    Public Latitude As String

    ''' <summary>
    ''' Longitude value
    ''' </summary>
    Public Longitude As String

    ''' <summary>
    ''' Longitude in decimal format
    ''' </summary>
    Public DecimalLong As Double

    ''' <summary>
    ''' Latitude in decimal format
    ''' </summary>
    Public DecimalLat As Double

    ''' <summary>
    ''' Speed over the ground
    ''' </summary>
    Public SOG As String

    ''' <summary>
    ''' Course over the ground
    ''' </summary>
    Public COG As String
End Structure

''' <summary>
''' Structure for holding GPS sv data
''' </summary>
Public Structure GPSGSVData
    ''' <summary>
    ''' Satellite ID
    ''' </summary>
    Public SVid As String

    ''' <summary>
    ''' Carrier to Noise ratio
    ''' </summary>
    Public SVcno As String
End Structure

''' <summary>
''' Structure defining the version information for various
''' pieces of hardware and software
''' </summary>
Public Structure VersionInfo
    ''' <summary>
    ''' AIS software major version
    ''' </summary>
    Public AISSWVerMaj As Integer

    ''' <summary>
    ''' AIS software variant
    ''' </summary>
    Public AISSWVariant As Integer

    ''' <summary>
    ''' AIS software revision number
    ''' </summary>
    Public AISSWVerRev As Integer

    ''' <summary>
    ''' AIS software developer revision
    ''' </summary>
    Public AISSWVerDev As Integer

    ''' <summary>
    ''' AIS FPGA version number
    ''' </summary>
    Public FPGAVer As Integer

    ''' <summary>
    ''' GPS hardware version
    ''' </summary>
    Public GPSHWVer As String

    ''' <summary>
    ''' GPS software version
    ''' </summary>
    Public GPSSWVer As String

    ''' <summary>
    ''' AIS serial number
    ''' </summary>
    Public SerNo As String
End Structure

''' <summary>
''' Simple statistics structure
''' </summary>
Public Structure Statistics
    ''' <summary>
    ''' Number of channel A rx'd messages
    ''' </summary>
    Public NumRXA As Integer

    ''' <summary>
    ''' Number of channel B rx'd messages
    ''' </summary>
    Public NumRXB As Integer

    ''' <summary>
    ''' Number of channel A sent messages
    ''' </summary>
    Public NumTXA As Integer

    ''' <summary>
    ''' Number of channel B sent messages
    ''' </summary>
    Public NumTXB As Integer
End Structure

''' <summary>
''' Types of LED functions
''' </summary>
Public Enum BlueLEDType
    ''' <summary>
    ''' Switch function
    ''' </summary>
    SwitchFunction = 0

    ''' <summary>
    ''' RX Traffic Monitor function
    ''' </summary>
    RX_TrafficFunction
End Enum

''' <summary>
''' The various SRM switch types
''' </summary>
Public Enum SRMType
    ''' <summary>
    ''' No switches present
    ''' </summary>
    NoSwitch = 0

    ''' <summary>
    ''' SRM ability enabled
    ''' </summary>
    SRM = 1

    ''' <summary>
    ''' Disable transmitter off option enabled
    ''' </summary>
    TxOff = 2

    ''' <summary>
    ''' Transmitter toggle option enabled
    ''' </summary>
    TXToggle = 3
End Enum

''' <summary>
''' Various reasons why a transmitter may be disabled
''' </summary>
Public Enum TxDisableState
    ''' <summary>
    ''' Transmitter enabled
    ''' </summary>
    TxEnabled = 0

    ''' <summary>
    ''' Transmitter waiting for first tx before disabling
    ''' </summary>
    WaitFirstTx = 1

    ''' <summary>
    ''' Transmitter disabled by secondary switching
    ''' </summary>
    SecSwichDisable = 4

    ''' <summary>
    ''' Transmitter disabled by primary switching
    ''' </summary>
    PriSwitchDisable = 8

    ''' <summary>
    ''' Transmitter A disabled by MMSI
    ''' </summary>
    MMSIDisableA = 10

    ''' <summary>
    ''' Transmitter B disabled by MMSI
    ''' </summary>
    MMSIDisableB = 11

    ''' <summary>
    ''' Transmitter disable by alarm
    ''' </summary>
    AlarmDisable = &H14

    ''' <summary>
    ''' Transmitter disabled upon invoking of test mode
    ''' </summary>
    TestDisable = &H28

    ''' <summary>
    ''' Transmitter disabled upon invoking of base station configuration
    ''' </summary>
    BSModeDisable = &H50
End Enum

''' <summary>
''' The various static data used in AIS communications
''' </summary>
Public Structure StaticData
    ''' <summary>
    ''' The MMSI used by the AIS
    ''' </summary>
    Public MMSI As String

    ''' <summary>
    ''' The name of the vessel that uses the AIS
    ''' </summary>
    Public Name As String

    ''' <summary>
    ''' AIS callsign
    ''' </summary>
    Public CallSign As String

    ''' <summary>
    ''' Vendor ID
    ''' </summary>
    Public VendorID As String

    ''' <summary>
    ''' Vessel type
    ''' </summary>
    Public VesselType As String

    ''' <summary>
    ''' Dimension A length
    ''' </summary>
    Public DimensionA As Integer

    ''' <summary>
    ''' Dimension B length
    ''' </summary>
    Public DimensionB As Integer

    ''' <summary>
    ''' Dimension C length
    ''' </summary>
    Public DimensionC As Integer

    ''' <summary>
    ''' Dimension D length
    ''' </summary>
    Public DimensionD As Integer

    ''' <summary>
    ''' The exact SRM type configuration
    ''' </summary>
    Public SRMConfig As SRMType

    ''' <summary>
    ''' Function configuration of blue LED
    ''' </summary>
    Public LEDConfig As BlueLEDType
End Structure
