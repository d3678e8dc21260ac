''' <summary>
''' Byte-coded enums name tool models, station kinds and serial speed codes; several tool names
''' share a byte (T210 and JT are 1; six names, TR245 through TE, are 2), so a byte cannot tell them
''' apart.
''' </summary>
Public Enum GenericStationTools As Byte
    NO_TOOL = &H0
    T210 = &H1
    TR245 = &H2
    UCR2 = &H2
    UCR4 = &H2
    T470 = &H2
    PA = &H3
    HT = &H4
    DS = &H5
    DR = &H6
    NT105 = &H7
    NP105 = &H8

    TR470 = &H2
    JT = &H1
    TE = &H2
End Enum

Public Enum eStationType
    ''' <summary>
    ''' UNKNOWN gets the implicit value 0, which is also the default of an unset field of this type.
    ''' </summary>
    UNKNOWN
    SOLD
    HA
    SF
    FA
    PH
End Enum


''' <summary>
''' Members hold sequential codes 0 to 12 rather than the baud rates, so BPS_9600 converts to 3, not
''' 9600.
''' </summary>
Public Enum SpeedRs232 As Byte
    BPS_1200 = &H0
    BPS_2400 = &H1
    BPS_4800 = &H2
    BPS_9600 = &H3
    BPS_19200 = &H4
    BPS_38400 = &H5
    BPS_57600 = &H6
    BPS_115200 = &H7
    BPS_230400 = &H8
    BPS_250000 = &H9
    BPS_460800 = &HA
    BPS_500000 = &HB
    BPS_921600 = &HC
End Enum
