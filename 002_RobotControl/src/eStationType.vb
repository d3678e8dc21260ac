''' <summary>
''' Station types as Integers; UNKNOWN is 0, the default value.
''' </summary>
Public Enum eStationType As Integer
    UNKNOWN
    SOLD
    HA
    SF
    FA
    PH
End Enum
