''' <summary>
''' State variable used in controlling the AIS software
''' update sequence.
''' </summary>
Friend Enum UpdateState
    ''' <summary>
    ''' Later steps number consecutively in declaration order; inserting one renumbers all that
    ''' follow.
    ''' </summary>
    NotInUpdateMode = 0
    StartUpdate
    WaitFirstPowerCycle
    SendBootPass
    SendAppCmd
    WaitBootResponse
    WaitEraseResponse
    SendHex
    CheckHexResponse
    WaitSecondPowerCycle
    CheckBootOK
    UpdateComplete
    Failure
End Enum

''' <summary>
''' State variable used for the Play/Pause button
''' </summary>
Public Enum PauseState
    Pause = 0
    Play = 1
End Enum


''' <summary>
''' State variable used in controlling the diagnostic update sequence.
''' </summary>
Public Enum DiagState
    ''' <summary>
    ''' Each OK value is even and its BAD partner follows it.
    ''' </summary>
    MMSI_OK = 0
    MMSI_BAD
    GPS_OK
    GPS_BAD
    TX_OK
    TX_BAD
    RX_OK
    RX_BAD
End Enum

''' <summary>
''' Alarm identifiers reported by the AIS
''' </summary>
Friend Enum AlarmID
    ''' <summary>
    ''' These values have gaps and are not in ascending order.
    ''' </summary>
    AlarmIDAIS = 0
    AlarmIDTX = 1
    AlarmIDVSWR = 2
    AlarmIDRX1 = 3
    AlarmIDRX2 = 4
    AlarmIDSensor = 26
    AlarmIDSOG = 29
    AlarmIDCOG = 30
    AlarmIDNoiseA = 67
    AlarmIDNoiseB = 68
    AlarmID12V = 57
    AlarmID6V = 58
    AlarmID3V3 = 76
End Enum
