''' <summary>
''' Command codes for soldering stations, three or four characters long. Read and write forms differ
''' only in the leading R or W.
''' </summary>
Friend Class cls_Orders_Sold

#Region "RS-232 CONTROL CODES"

    ''' <summary>
    ''' Same three-space string as RS232_CONTROL_ERROR, so a comparison against either one matches
    ''' both.
    ''' </summary>
    Public Const RS232_CONTROL_NULL = "   "

    Public Const RS232_CONTROL_ERROR = "   "

    ''' <summary>
    ''' Est£n deshabilitados. Se proecesan directamente en el HOST MILEVIA
    ''' </summary>
    ''' <remarks></remarks>
    Public Const RS232_CONTROL_RSSx = "RSS"     ' Read Value Function Softkey
    ''' <summary>
    ''' Est£n deshabilitados. Se proecesan directamente en el HOST MILEVIA
    ''' </summary>
    ''' <remarks></remarks>
    Public Const RS232_CONTROL_WSSx = "WSS"         ' Write Value Function Softkey

    ''' <exclude/>
    Public Const RS232_CONTROL_WSAx = "WTA"         ' Write Type Adjust --> Tool 1 or Tool 2
    ''' <exclude/>
    Public Const RS232_CONTROL_WSOx = "WTO"


    Public Const RS232_CONTROL_RGSx = "RGS" 'Lee el comando 0x52 0x47 din parámetros
    ''' <summary>
    ''' This sends "WSA", while RS232_CONTROL_WSAx above sends "WTA". Likewise WTOx sends "WSO" and
    ''' WSOx sends "WTO". Go by the string, not the name.
    ''' </summary>
    Public Const RS232_CONTROL_WTAx = "WSA"     ' Write Type Adjust --> Tool 1 or Tool 2
    Public Const RS232_CONTROL_WTOx = "WSO"
    ''' <summary>
    ''' Same string as RS232_CONTROL_RSE in cls_Orders_JTSE.
    ''' </summary>
    Public Const RS232_CONTROL_RESx = "RSE" 'Read Stay Enabled

    Public Const RS232_CONTROL_WESx = "WES"     ' Write Stay Enabled

    Public Const RS232_CONTROL_RENx = "REN"     ' Read Energy ON/OFF
    Public Const RS232_CONTROL_WENx = "WEN"     ' Write Energy ON/OFF

    ' Internal Use

    Public Const RS232_CONTROL_RSVR = "RSVR"    ' Read VeRsiOn


    Public Const RS232_CONTROL_RMAT = "RMAT"    ' Read Manufacturing Type

    Public Const RS232_CONTROL_WMAT = "WMAT"    ' Write Manufacturing Type


    Public Const RS232_CONTROL_RMIT = "RMIT"    ' Read Model Type

    Public Const RS232_CONTROL_WMIT = "WMIT"    ' Write Model Type


    Public Const RS232_CONTROL_RPLM = "RPLM"    ' Read Power Limit Mode


    Public Const RS232_CONTROL_WPLM = "WPLM"    ' Write Power Limit Mode


    Public Const RS232_CONTROL_RSER = "RSER"    ' Read Station Software Edition Revision


    ''' <summary>
    ''' Ends in a space, so it is four characters long and never equals RS232_CONTROL_RTTx.
    ''' </summary>
    Public Const RS232_CONTROL_RTT = "RTT "     ' Read Tool Type --> RTTx


    Public Const RS232_CONTROL_WRSP = "WRSP"    ' Write Restart Station Program

    Public Const RS232_CONTROL_WRST = "WRST"    ' Write Reset Station To Factory

    Public Const RS232_CONTROL_WNVS = "WNVS"    ' OK for 5000 Command not valid for this station


    ' Read & Write Customization Of Station
    '=======================================================================================


    ' TOOL x (x = A,B)
    '-----------------

    Public Const RS232_CONTROL_RSMN = "RSMN"


    Public Const RS232_CONTROL_RSTx = "RST"     ' Read Set Temperature
    Public Const RS232_CONTROL_WSTx = "WST"     ' Write Set Temperature

    ' Advanced Configuration
    '----------------------------------------------------------------------------
    Public Const RS232_CONTROL_RTTx = "RTT"     ' Read Tool Type

    Public Const RS232_CONTROL_RPPx = "RPP"     ' Read Power Present
    Public Const RS232_CONTROL_RPEx = "RPE"     ' Read Error In Power

    Public Const RS232_CONTROL_RPSx = "RPS"     ' Read Power Set
    Public Const RS232_CONTROL_WPSx = "WPS"     ' Write Power Set

    Public Const RS232_CONTROL_RCTx = "RCT"     ' Read Current Temperature
    Public Const RS232_CONTROL_RQTx = "RQT"     ' Read Current Set Temperature
    Public Const RS232_CONTROL_REDx = "RED"     ' Read Error in Sold --> Changes when Current Temp is bellow -10º of Set Temp


    Public Const RS232_CONTROL_RHAx = "RHA"     ' Read Time High Alarm ENABLED Soldering Timer (Same as Sleep)
    Public Const RS232_CONTROL_WHAx = "WHA"     ' Write Time High Alarm


    Public Const RS232_CONTROL_RLAx = "RLA"     ' Read Time Low Alarm ENABLED Idle Timer (Same as Hyber)
    Public Const RS232_CONTROL_WLAx = "WLA"     ' Write Time Low Alarm

    Public Const RS232_CONTROL_RTAx = "RTA"     ' Read Temperature Adjust


    ''' <summary>
    ''' These two-letter codes are the start of many longer ones; "RS", for example, begins "RSS",
    ''' "RST" and "RSE". A prefix test against them matches more than one command.
    ''' </summary>
    Public Const RS232_CONTROL_RAxy = "RA"      ' Read ADC VALUE
    Public Const RS232_CONTROL_WAxy = "WA"      ' Write ADC VALUE

    Public Const RS232_CONTROL_RSxy = "RS"      ' Read SELECT AD
    Public Const RS232_CONTROL_WSxy = "WS"      ' Write SELECT AD

    Public Const RS232_CONTROL_RDxy = "RD"      ' Read ADC CPM DATA
    Public Const RS232_CONTROL_WDxy = "WD"      ' Write ADC CPM DATA

    Public Const RS232_CONTROL_RHxy = "RH"      ' Read HANDLE INFO
    Public Const RS232_CONTROL_WHxy = "WH"      ' Write PTR HANDLE INFO


    Public Const RS232_CONTROL_RCPx = "RCP"         ' Read Counter Plugged
    Public Const RS232_CONTROL_RCNx = "RCN"         ' Read Counter Connection
    Public Const RS232_CONTROL_RCSx = "RCS"         ' Read Counter Sleep Cycles
    Public Const RS232_CONTROL_RCHx = "RCH"         ' Read Counter Hibernation Cycles
    Public Const RS232_CONTROL_RCWx = "RCW"         ' Read Counter time Working
    Public Const RS232_CONTROL_RCCx = "RCC"         ' Read Counter time At Sleep
    Public Const RS232_CONTROL_RCDx = "RCD"         ' Read Counter time At Hibernation
    ''' <summary>
    ''' Same string as RS232_CONTROL_RSC in cls_Orders_JTSE.
    ''' </summary>
    Public Const RS232_CONTROL_RSCx = "RSC"         ' Read Number Of Desoldering

#End Region

End Class
