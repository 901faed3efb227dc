' Bit flags for configuration property restrictions that can be summed. Each DisplayName also
' carries 128 plus the member's own value: for example, Constant (4) gives 132 and Device Specific
' (32) gives 160.
Imports Braretix.Shared.v1

Namespace Lon.Xif
''' <summary>
''' Flag codes of a configuration property.
''' </summary>
''' <remarks></remarks>
<Flags()>
Public Enum ConfigurationPropertyFlag
    <DisplayName(ConfigurationPropertyFlag.ConstantFlag, 132, "Constant")>
    ConstantFlag = 4
    <DisplayName(ConfigurationPropertyFlag.DeviceOffline, 130, "Device Offline")>
    DeviceOffline = 2
    <DisplayName(ConfigurationPropertyFlag.DeviceSpecific, 160, "Device Specific")>
    DeviceSpecific = 32
    <DisplayName(ConfigurationPropertyFlag.FunctionBlocDisabled, 129, "Function Bloc Disabled")>
    FunctionBlocDisabled = 1
    <DisplayName(ConfigurationPropertyFlag.ManufacturingOnly, 144, "Manufacturing Only")>
    ManufacturingOnly = 16
    ''' <summary>
    ''' NoRestrictions is 128 both as its value and as its display number, and 128 is the bit added
    ''' to every other display number.
    ''' </summary>
    <DisplayName(ConfigurationPropertyFlag.NoRestrictions, 128, "No Restrictions")>
    NoRestrictions = 128
    <DisplayName(ConfigurationPropertyFlag.ResetRequired, 136, "Reset Required")>
    ResetRequired = 8
End Enum
End Namespace
