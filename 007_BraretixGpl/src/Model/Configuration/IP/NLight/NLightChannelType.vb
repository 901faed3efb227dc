' Channel kinds numbered from one: Occupancy 1, Switch 2, Photocell 3. Zero matches no member.
Namespace Model.Configuration.IP.NLight
    Public Enum NLightChannelType
        Occupancy = &H1
        [Switch]
        Photocell
    End Enum
End Namespace
