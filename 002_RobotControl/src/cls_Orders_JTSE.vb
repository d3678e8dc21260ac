''' <summary>
''' Command codes for the JTSE station. Read and write forms differ only in the leading R or W.
''' "RSE" and "RSC" are also defined in cls_Orders_Sold under other names, so a received code alone
''' does not show which table it belongs to.
''' </summary>
Friend Class cls_Orders_JTSE

#Region "RS-232 CONTROL CODES"

    Public Const RS232_CONTROL_RSF = "RSF"      ' Read Set Temperature of Station Connected
    Public Const RS232_CONTROL_WSF = "WSF"      ' Write Set Temperature of Station Connected


    Public Const RS232_CONTROL_RSE = "RSE"      ' Read Set Temperature Error
    Public Const RS232_CONTROL_WSE = "WSE"      ' Write Set Temperature Error
    Public Const RS232_CONTROL_RAT = "RAT"      ' Read Set ToolS Auto-Sleep Time
    Public Const RS232_CONTROL_RET = "RET"      ' Read Set ToolS Auto-Hibernation Time

    Public Const RS232_CONTROL_RWM = "RWM"      ' Read Working Mode
    Public Const RS232_CONTROL_WWM = "WWM"      ' Write Working Mode

    Public Const RS232_CONTROL_RMAF = "RMAF"    ' Read Max Alarm Limit FarenHeigth
    Public Const RS232_CONTROL_WMAF = "WMAF"    ' Write Max Alarm Limit FarenHeigth
    Public Const RS232_CONTROL_RMIF = "RMIF"    ' Read Min Alarm Limit FarenHeigth
    Public Const RS232_CONTROL_WMIF = "WMIF"    ' Write Min Alarm Limit FarenHeigth

    Public Const RS232_CONTROL_RMAE = "RMAE"    ' Read Max Error Alarm Limit FarenHeigth
    Public Const RS232_CONTROL_WMAE = "WMAE"    ' Write Max Error Alarm Limit FarenHeigth
    Public Const RS232_CONTROL_RMIE = "RMIE"    ' Read Min Error Alarm Limit FarenHeigth
    Public Const RS232_CONTROL_WMIE = "WMIE"    ' Write Min Error Alarm Limit FarenHeigth

    Public Const RS232_CONTROL_ROH = "ROH"      ' Read Number Of Hours Of Operation
    Public Const RS232_CONTROL_RWH = "RWH"      ' Read Number Of Hours In Work
    Public Const RS232_CONTROL_RTC = "RTC"      ' Read Number Of Sleep Cycles
    Public Const RS232_CONTROL_RSC = "RSC"      ' Read Number Of Desoldering

#End Region

End Class
