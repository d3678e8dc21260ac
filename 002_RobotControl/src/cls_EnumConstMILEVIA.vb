''' <summary>
''' Groups the enums and constants that the station, port and tool classes use for their fields:
''' setting limits, error and status codes, sleep and hibernation choices and unit codes. It holds
''' no state and has no methods.
''' </summary>
Friend Class cls_EnumConstMILEVIA

    Public Enum FeedingDirectionSF As Byte
        BACKWARD = 0
        FORWARD = 1
    End Enum

    ''' <summary>
    ''' Feed speed and tin length limits are Decimal, so fractional bounds such as 0.5 are kept
    ''' exactly.
    ''' </summary>
    Public Const MAX_FEED_SPEED_SF As Decimal = 120 ' mm/seg.
    Public Const MIN_FEED_SPEED_SF As Decimal = 0.5 ' mm/seg.

    Public Const MAX_TIN_LENGTH_SF As Decimal = 250 'mm
    Public Const MIN_TIN_LENGTH_SF As Decimal = 0.5 ' mm

    Public Enum CounterType As Byte

        TOTAL_COUNTER = 0
        PARTIAL_COUNTER = 1

    End Enum

    Public Enum Port As Byte

        NUM_1 = 1
        NUM_2 = 2
        NUM_3 = 3
        NUM_4 = 4

    End Enum

    Public Enum StationErrorSF As Byte

        OK = 0
        TIN_FEEDING_ERROR = 1

    End Enum

    Public Const WITHOUT_ADDRESES As Byte = 255 '0xFF

    Public Enum FeedingModeSF As Byte
        CONTINUOUS = 1
        DISCONTINUOUS = 2
    End Enum

    Public Enum WireThicknessSF As Byte

        D_00_08 = 0
        D_08_12 = 1
        D_12_99 = 2

    End Enum

    Public Enum StationError As Byte

        OK = 0
        STOP_OVERLOAD_TRAFO = 1
        WRONG_SENSOR_TRAFO = 2
        MEMORY = 3
        MAINS_FREQUENCY = 4

    End Enum

    Public Enum OnOff As Byte

        _OFF = 0
        _ON = 1

    End Enum

    ''' <summary>
    ''' Several members share one value (150, 160, 130 and 0 each appear more than once), so turning
    ''' a number back into a name, for example with ToString, cannot tell which member was meant.
    ''' </summary>
    Public Enum MaxPowerLimit As Integer

        DDR = 150
        HDR = 270
        DT = 160
        PS = 160
        DM = 160
        DD = 150
        DI = 130
        HD = 270
        CD_CF = 130
        CS_CV = 0
        CP = 0
        NA = 0
        JT = 0

    End Enum

    ''' <summary>
    ''' Member values are codes 0 to 7, not milliseconds; the time appears only in the name.
    ''' </summary>
    Public Enum SpeedContinuousMode As Byte
        OFF = 0
        T_10mS = 1
        T_20mS = 2
        T_50mS = 3
        T_100mS = 4
        T_200mS = 5
        T_500mS = 6
        T_1000mS = 7
    End Enum

    Public Enum Unit As Byte

        CELSIUS = 67    'Ascii C
        FAHRENHEIT = 70 'Ascii F

    End Enum

    ''' <summary>
    ''' Only two distinct values are used, 180 and 260, so the same name ambiguity as in
    ''' MaxPowerLimit applies.
    ''' </summary>
    Public Enum DefaultTempSleep As Integer

        T210 = 180
        T245 = 180
        PA = 180
        HT = 180
        DS = 260
        DR = 260
        NT205 = 180
        NP105 = 180

    End Enum

    ''' <summary>
    ''' These Boolean constants share their names with the OnOff enum members:
    ''' cls_EnumConstMILEVIA._ON is True, while OnOff._ON is the Byte 1, so the qualifier decides
    ''' the type.
    ''' </summary>
    Public Const _OFF As Boolean = False
    Public Const _ON As Boolean = True

    Public Const MAX_TEMP As Integer = 450
    Public Const MAX_TEMP_HD As Integer = 500

    Public Const MIN_TEMP As Integer = 90

    Public Const MIN_TEMP_DR_DS As Integer = 180

    Public Const DEFAULT_TEMP As Integer = 350
    Public Const DEFAULT_SLEEP_TIME As Byte = 0                                 '0 minutes
    Public Const DEFAULT_HIBERNATION_TIME As Byte = 30                          '30 minutes
    Public Const MAX_TEMP_ADJUST = 50
    Public Const MIN_TEMP_ADJUST = -50
    Public Const MAX_TEMP_ALARM = 500
    Public Const MIN_TEMP_ALARM = 40

    Public Enum TimeSleep As Integer

        MINUTE_0 = 0
        MINUTE_1 = 1
        MINUTE_2 = 2
        MINUTE_3 = 3
        MINUTE_4 = 4
        MINUTE_5 = 5
        MINUTE_6 = 6
        MINUTE_7 = 7
        MINUTE_8 = 8
        MINUTE_9 = 9
        ''' <summary>
        ''' NO_SLEEP uses 99999, far outside the minute values, as its own marker rather than a
        ''' time.
        ''' </summary>
        NO_SLEEP = 99999
    End Enum

    ''' <summary>
    ''' Steps of 5 minutes from 0 to 60, plus NO_HIBERNATION with the same 99999 marker as
    ''' TimeSleep.
    ''' </summary>
    Public Enum TimeHibernation As Integer

        MINUTE_0 = 0
        MINUTE_5 = 5
        MINUTE_10 = 10
        MINUTE_15 = 15
        MINUTE_20 = 20
        MINUTE_25 = 25
        MINUTE_30 = 30
        MINUTE_35 = 35
        MINUTE_40 = 40
        MINUTE_45 = 45
        MINUTE_50 = 50
        MINUTE_55 = 55
        MINUTE_60 = 60
        NO_HIBERNATION = 99999
    End Enum

    Public Enum ToolError As Byte

        OK = 0
        SHORT_CIRCUIT = 1
        SHORT_CIRCUIT_NR = 2
        OPEN_CIRCUIT = 3
        NO_TOOL = 4
        WRONG_TOOL = 5
        DETECTION_TOOL = 6
        MAX_POWER = 7
        STOP_OVERLOAD_MOS = 8

    End Enum

    Public Enum ToolStatus As Integer

        No_Stand = 0
        Stand_To_Sleep = 1
        Sleep = 2
        Hibernation = 3
        Actually_Soldering = 4

    End Enum

    Public Enum Tool As Integer

        DESOLDER_A_25W_RED_DC = 5
        DESOLDER_A_45W_RED_DC = 6

    End Enum

    Public Enum ToolStatusExtractor As Integer

        Extractor_OFF = 0
        Extractor_ON = 10

    End Enum

    Public Enum ToolStatusDesoldering As Integer

        Desoldering_OFF = 0
        Desoldering_ON = 100

    End Enum

End Class
