Imports System.ComponentModel
Namespace Configuration.IP.SmartSense
  ''' <summary>
  ''' Numbering starts at 1, so no action kind has the value 0; new configurable kinds need their
  ''' own value.
  ''' </summary>
  Public Enum SmartSenseCustomActionType

    ''' <summary>
    ''' Set value action type
    ''' </summary>
    <Description("Set to value")>
    SetToValue = 1

    ' Non configurable actions
    ' These action types are only used during the interaction process between platform and compiler.

    ''' <summary>
    ''' Trigger update of all instructions referencing the object holding the action
    ''' </summary>
    <Description("Trigger update")>
    TriggerUpdate = 2
  End Enum

End Namespace
