' Sends a value change for a ShortStack resource to the device by writing the nviModify network
' variable. Write reformats that variable as UNVT_modify_val2 and fills its four fields with a
' type code, an index, a mode and the value. It then saves the variable and raises a MemoryValue
' property change on the resource.
Namespace Configuration.ShortStack

Public Class ShortStackObjectResourceModifyHelper

  ''' <summary>
  ''' Written as a number into field 2: Automatic is 0 and Manual is 1.
  ''' </summary>
  Public Enum InternalValueMode
    Automatic
    Manual
  End Enum

  ''' <summary>
  ''' The members take implicit values 0..11 in declaration order and are written into field 0 as
  ''' codes, so inserting or reordering members changes what is written.
  ''' </summary>
  Public Enum InternalValueType

    HardwareInput
    WirelessInput
    SmartInput

    HardwareOutput

    NumericVariable
    EnumVariable
    WirelessOutput
    BooleanVariable

    LightOutput

    SunblindTranslation
    SunblindRotation

    MultiSensor

  End Enum

  Public Shared Sub Write(platform As Platforms.ShortStack.ShortStackPlatform, resource As ShortStackObjectResource, value As Double, modeIsManual As Boolean)

    Dim lonService As Network.Data.Lon.ILonService = platform.Device.GetService(Of Network.Data.Lon.ILonService)()
    Dim index As Integer = resource.GetIndexToDisplay()
    Dim nviModify As Network.Data.Lon.INetworkVariable = CType(lonService.GetObjectFromQuery("LonMarkObjects/NetworkVariables:ProgrammaticName=nviModify", False), Network.Data.Lon.INetworkVariable)
    nviModify.ChangeFormat(New Network.Data.Lon.TypeFormatInfo("UNVT_modify_val2", Network.Data.Lon.Drf.FileScope.First, lonService.ProgramId), True)

    ' Select Case True takes the first TypeOf that matches, so case order decides the code for a
    ' resource that fits more than one case. A smart button, or any type not listed, writes no
    ' code and leaves field 0 as it was.
    Select Case True

      Case TypeOf resource Is ShortStackNumericValueResource
        nviModify.RootFieldNode.Nodes(0).Value = InternalValueType.NumericVariable

      Case TypeOf resource Is ShortStackEnumValueResource
        nviModify.RootFieldNode.Nodes(0).Value = InternalValueType.EnumVariable

      Case TypeOf resource Is ShortStackBooleanValueResource
        nviModify.RootFieldNode.Nodes(0).Value = InternalValueType.BooleanVariable

      Case TypeOf resource Is ShortStackHardwareInputResource
        nviModify.RootFieldNode.Nodes(0).Value = InternalValueType.HardwareInput

      Case TypeOf resource Is ShortStackHardwareOutputResource
        nviModify.RootFieldNode.Nodes(0).Value = InternalValueType.HardwareOutput

      Case TypeOf resource Is ShortStackWirelessInputResource
        nviModify.RootFieldNode.Nodes(0).Value = InternalValueType.WirelessInput

      Case TypeOf resource Is ShortStackLightOutputResource
        nviModify.RootFieldNode.Nodes(0).Value = InternalValueType.LightOutput

      Case TypeOf resource Is ShortStackSunblindOutputResource
        If CType(resource, ShortStackSunblindOutputResource).NetworkValueType = SunblindOutputNetworkValueType.Translation Then
          nviModify.RootFieldNode.Nodes(0).Value = InternalValueType.SunblindTranslation
        Else
          nviModify.RootFieldNode.Nodes(0).Value = InternalValueType.SunblindRotation
        End If

      Case TypeOf resource Is ShortStackSmartButtonResource

      Case TypeOf resource Is ShortStackMultiSensorResource
        nviModify.RootFieldNode.Nodes(0).Value = InternalValueType.MultiSensor
        ' The multi-sensor index carries the sensor channel in its last two digits: index 3 with
        ' SensorLuxLevel becomes 302, and any other NetworkValueType stays at 300.
        index *= 100
        Select Case CType(resource, ShortStackMultiSensorResource).NetworkValueType
          Case MultiSensorNetworkValueType.SensorTemperature
            index += 1
          Case MultiSensorNetworkValueType.SensorLuxLevel
            index += 2
          Case MultiSensorNetworkValueType.RemoteTemperature
            index += 4
        End Select

    End Select

    nviModify.RootFieldNode.Nodes(1).Value = index
    ' IIf evaluates both branches and returns Object; the chosen mode lands in the field as 0 or
    ' 1.
    nviModify.RootFieldNode.Nodes(2).Value = IIf(modeIsManual, CType(InternalValueMode.Manual, ShortStackObjectResourceModifyHelper.InternalValueMode), CType(InternalValueMode.Automatic, ShortStackObjectResourceModifyHelper.InternalValueMode))
    nviModify.RootFieldNode.Nodes(3).Value = value

    ' Save runs only after all four fields are set.
    nviModify.Save()

    resource.NotifyPropertyChanged(New PropertyChangedEventArgs(resource, "MemoryValue"))

  End Sub

End Class

End Namespace
