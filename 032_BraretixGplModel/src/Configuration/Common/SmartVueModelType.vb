' SmartVue models, each tagged with SupportedSmartVueInputType attributes for the input types it
' provides; every model lists SpaceTemp.
Namespace Configuration.Common

    ''' <summary>
    ''' The values act as bits: 1 adds CO2, 2 adds Humidity and 4 adds Motion, matching the
    ''' attributes, so ECSmartVueHM = 6 = 2 + 4 lists Humidity and Motion; keep value and attributes
    ''' in step when adding a model.
    ''' </summary>
    Public Enum SmartVueModelType
        <SupportedSmartVueInputType(SmartVueInputType.SpaceTemp)>
        ECSmartVue = 0

        <SupportedSmartVueInputType(SmartVueInputType.SpaceTemp)>
        <SupportedSmartVueInputType(SmartVueInputType.CO2)>
        ECSmartVueC = 1

        <SupportedSmartVueInputType(SmartVueInputType.SpaceTemp)>
        <SupportedSmartVueInputType(SmartVueInputType.Humidity)>
        ECSmartVueH = 2

        <SupportedSmartVueInputType(SmartVueInputType.SpaceTemp)>
        <SupportedSmartVueInputType(SmartVueInputType.CO2)>
        <SupportedSmartVueInputType(SmartVueInputType.Humidity)>
        ECSmartVueCH = 3

        <SupportedSmartVueInputType(SmartVueInputType.SpaceTemp)>
        <SupportedSmartVueInputType(SmartVueInputType.Motion)>
        ECSmartVueM = 4

        <SupportedSmartVueInputType(SmartVueInputType.SpaceTemp)>
        <SupportedSmartVueInputType(SmartVueInputType.CO2)>
        <SupportedSmartVueInputType(SmartVueInputType.Motion)>
        ECSmartVueCM = 5

        <SupportedSmartVueInputType(SmartVueInputType.SpaceTemp)>
        <SupportedSmartVueInputType(SmartVueInputType.Humidity)>
        <SupportedSmartVueInputType(SmartVueInputType.Motion)>
        ECSmartVueHM = 6

        ''' <summary>
        ''' ECSmartVueCHM = 7 sets all three bits and so carries all four attributes.
        ''' </summary>
        <SupportedSmartVueInputType(SmartVueInputType.SpaceTemp)>
        <SupportedSmartVueInputType(SmartVueInputType.CO2)>
        <SupportedSmartVueInputType(SmartVueInputType.Humidity)>
        <SupportedSmartVueInputType(SmartVueInputType.Motion)>
        ECSmartVueCHM = 7
    End Enum
End Namespace
