Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Shared.Properties
Namespace Configuration.IP.SmartSense

  ''' <summary>
  '''   Category enumeration
  ''' </summary>
  Public Enum SmartSenseCategory


    ''' <summary>
    ''' Priority is independent of the numeric value: Light is 6 but priority 9, HeatingCooling is 8
    ''' but priority 5. Priority 101 keeps Unspecified well apart from the 1 to 12 used by the real
    ''' categories. Value 1 has no member. Keep both numbers unique when adding a category.
    ''' </summary>
    <Description("Unspecified")>
    <Priority(101)>
    Unspecified = 0

    ''' <summary>
    '''  Temperature
    ''' </summary>
    <Description("Temperature")>
    <Priority(1)>
    Temperature = 2


    ''' <summary>
    '''   Humidity
    ''' </summary>
    <Description("Humidity")>
    <Priority(2)>
    Humidity = 3

    ''' <summary>
    '''   CO2 level
    ''' </summary>
    <Description("CO2")>
    <Priority(3)>
    CO2Level = 4

    ''' <summary>
    '''   Fan speed
    ''' </summary>
    <Description("Fan Speed")>
    <Priority(4)>
    FanSpeed = 5



    ''' <summary>
    '''   Light
    ''' </summary>
    <Description("Light")>
    <Priority(9)>
    Light = 6

    ''' <summary>
    '''   Sunblind
    ''' </summary>
    <Description("Sunblind")>
    <Priority(10)>
    Sunblind = 7

    ''' <summary>
    '''   Heating and cooling
    ''' </summary>
    <Description("Heating/Cooling")>
    <Priority(5)>
    HeatingCooling = 8

    ''' <summary>
    '''   Eco-Vue
    ''' </summary>
    <Description("Eco-Vue")>
    <Priority(7)>
    EcoVue = 9


    ''' <summary>
    '''   Occupancy
    ''' </summary>
    <Description("Occupancy")>
    <Priority(8)>
    Occupancy = 10

    ''' <summary>
    ''' Custom action
    ''' </summary>
    <Description("Custom Action")>
    <Priority(11)>
    <Browsable(False)>
    CustomAction = 11

    ''' <summary>
    '''   Remote control
    ''' </summary>
    <Description("Remote Control")>
    <Priority(12)>
    <Browsable(False)>
    RemoteControl = 12

    ''' <summary>
    ''' Hvac
    ''' </summary>
    <Description("HVAC")>
    <Priority(6)>
    Hvac = 13


  End Enum

End Namespace
