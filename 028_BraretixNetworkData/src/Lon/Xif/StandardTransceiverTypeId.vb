' Names the standard transceiver types by numeric code and attaches a label string to each through
' DisplayName, whose first argument is the member itself. The codes are explicit and sparse: 0, 1,
' 5 to 16, 18 to 24, 142 to 146, 152, 154 and 254. Casting any other number, such as 3 or 17,
' gives a value with no named member.
Imports Braretix.Common

Namespace Lon.Xif
    ''' <summary>
    ''' Enumeration of the element
    ''' </summary>
    Public Enum StandardTransceiverTypeId
        ''' <summary>
        ''' Custom is the zero value, so an unassigned field of this type reads as Custom.
        ''' </summary>
        <DisplayName(StandardTransceiverTypeId.Custom, "Custom")> Custom = 0
        <DisplayName(StandardTransceiverTypeId.TPXF1250, "TP/XF-1250")> TPXF1250 = 1
        <DisplayName(StandardTransceiverTypeId.PL10, "PL-10")> PL10 = 5
        <DisplayName(StandardTransceiverTypeId.BackPlane, "BACKPLANE")> BackPlane = 6
        <DisplayName(StandardTransceiverTypeId.TPFT10, "TP/FT-10")> TPFT10 = 7
        <DisplayName(StandardTransceiverTypeId.PL20C, "PL-20C")> PL20C = 8
        <DisplayName(StandardTransceiverTypeId.PL20N, "PL-20N")> PL20N = 9
        <DisplayName(StandardTransceiverTypeId.PL30, "PL-30")> PL30 = 10
        <DisplayName(StandardTransceiverTypeId.TPRS48578, "TP/RS485-78")> TPRS48578 = 11
        <DisplayName(StandardTransceiverTypeId.TPRS485625, "TP/RS485-625")> TPRS485625 = 12
        <DisplayName(StandardTransceiverTypeId.TPRS4851250, "TP/RS485-1250")> TPRS4851250 = 13
        ''' <summary>
        ''' The labels of DC78, DC625, DC1250 and the two SECD members do not begin with DC, so code
        ''' that matches on the label must use the label text, not the member name.
        ''' </summary>
        <DisplayName(StandardTransceiverTypeId.DC78, "RALNEZO-78")> DC78 = 14
        <DisplayName(StandardTransceiverTypeId.DC625, "RALNEZO-625")> DC625 = 15
        <DisplayName(StandardTransceiverTypeId.DC1250, "RALNEZO-1250")> DC1250 = 16
        <DisplayName(StandardTransceiverTypeId.PL20CLOW, "PL-20C-LOW")> PL20CLOW = 18
        <DisplayName(StandardTransceiverTypeId.PL20NLOW, "PL-20N-LOW")> PL20NLOW = 19
        <DisplayName(StandardTransceiverTypeId.PL20A, "PL-20A")> PL20A = 20
        <DisplayName(StandardTransceiverTypeId.PL20ALOW, "PL-20A-LOW")> PL20ALOW = 21
        <DisplayName(StandardTransceiverTypeId.IP10L, "IP-10L")> IP10L = 22
        <DisplayName(StandardTransceiverTypeId.IP10W, "IP-10W")> IP10W = 23
        <DisplayName(StandardTransceiverTypeId.FO20S, "FO-20S")> FO20S = 24
        ''' <summary>
        ''' Codes jump from 24 to 142 here. Every member has an explicit code, so moving a line
        ''' changes nothing, but changing a number changes which member an existing value maps to.
        ''' </summary>
        <DisplayName(StandardTransceiverTypeId.DC3378, "DC33-78")> DC3378 = 142
        <DisplayName(StandardTransceiverTypeId.DC33625, "DC33-625")> DC33625 = 143
        <DisplayName(StandardTransceiverTypeId.DC331250, "DC33-1250")> DC331250 = 144
        <DisplayName(StandardTransceiverTypeId.DC1250SECD, "RALNEZO-1250/SECD")> DC1250SECD = 145
        <DisplayName(StandardTransceiverTypeId.DC2500SECD, "RALNEZO-2500/SECD")> DC2500SECD = 146
        <DisplayName(StandardTransceiverTypeId.FO20L, "FO-20L")> FO20L = 152
        <DisplayName(StandardTransceiverTypeId.IP852, "IP-852")> IP852 = 154
        <DisplayName(StandardTransceiverTypeId.PyxosFT, "Pyxos-FT")> PyxosFT = 254
    End Enum
End Namespace
