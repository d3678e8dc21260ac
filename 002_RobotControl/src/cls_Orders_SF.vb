''' <summary>
''' Command codes for the solder wire feeder. Every station code here is four characters long.
''' </summary>
Friend Class cls_Orders_SF

#Region "RS-232 CONTROL CODES"

    ''' <summary>
    ''' Same three-space string as RS232_CONTROL_ERROR, so a comparison cannot tell the two apart.
    ''' </summary>
    Public Const RS232_CONTROL_NULL = "   "

    Public Const RS232_CONTROL_ERROR = "   "

    ' STATION
    '========
    Public Const RS232_CONTROL_RSMN = "RSMN"

    Public Const RS232_CONTROL_RMOD = "RMOD"        ' Read Set Forw/Bckw
    Public Const RS232_CONTROL_WMOD = "WMOD"        ' Write Set Forw/Bckw

    Public Const RS232_CONTROL_RLEN = "RLEN"        ' Read Set Thick Lenght
    Public Const RS232_CONTROL_WLEN = "WLEN"        ' Write Set Thick Lenght

    Public Const RS232_CONTROL_RSPD = "RSPD"        ' Read Set Speed
    Public Const RS232_CONTROL_WSPD = "WSPD"        ' Write Set Speed

    Public Const RS232_CONTROL_RECV = "RECV"        ' Read Enable Continuous Speed Variation
    Public Const RS232_CONTROL_WECV = "WECV"        ' Write Enable Continuous Speed Variation

    Public Const RS232_CONTROL_WSFD = "WSFD"        ' Write Values to Start Fedding
    Public Const RS232_CONTROL_WSSD = "WSSD"        ' Write Values to Stop Fedding
    Public Const RS232_CONTROL_WSLD = "WSLD"        ' Write to check status.

    Public Const RS232_CONTROL_RTES = "RTES"        ' Read Station Error
    Public Const RS232_CONTROL_WTES = "WTES"        ' Reset Error Station

    ''' <summary>
    ''' Same string as RS232_CONTROL_WNVS in cls_Orders_Sold.
    ''' </summary>
    Public Const RS232_CONTROL_WNVS = "WNVS"        ' NAK for 5000 Command not valid for this station

    Public Const RS232_CONTROL_RTHI = "RTHI"        ' Read HEATER TRAFO Information
    Public Const RS232_CONTROL_WTHI = "WTHI"        ' Write HEATER TRAFO Information

    ' Counters
    '--------
    Public Const RS232_CONTROL_RCPT = "RCPT"        ' Read Counter Plugged Total
    ''' <summary>
    ''' Only the partial counters have write codes (WCPP, WCFP, WCTP). The totals can only be read,
    ''' matching CounterType TOTAL and PARTIAL.
    ''' </summary>
    Public Const RS232_CONTROL_RCPP = "RCPP"        ' Read Counter Plugged Partial
    Public Const RS232_CONTROL_WCPP = "WCPP"        ' Write Counter Plugged Partial

    Public Const RS232_CONTROL_RCFT = "RCFT"        ' Read Fedding Counter for Total time
    Public Const RS232_CONTROL_RCFP = "RCFP"        ' Read Fedding Counter for Partial time

    Public Const RS232_CONTROL_WCFP = "WCFP"        ' Write Fedding Counter for Partial time

    Public Const RS232_CONTROL_RCTT = "RCTT"        ' Read Counter Total Feeding Tin
    Public Const RS232_CONTROL_RCTP = "RCTP"        ' Read Counter Partial Tin

    Public Const RS232_CONTROL_WCTP = "WCTP"        ' Write Counter Partial Tin

#End Region

End Class
