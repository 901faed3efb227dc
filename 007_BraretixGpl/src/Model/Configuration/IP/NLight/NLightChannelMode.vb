' Channel modes: Local is 0 and Global is &H10, which is 16 in decimal.
Namespace Model.Configuration.IP.NLight
    Public Enum NLightChannelMode
        Local = &H0
        [Global] = &H10
    End Enum
End Namespace
