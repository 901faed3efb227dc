' Presents a multi-sensor resource's calibration and timeout settings as view properties, each
' fetched from the Properties collection by a string key. InitializeViewProperties first lets the
' base class build its properties. It then registers one view property per model setting under the
' key its getter reads, fixes the units of the ones that carry units, and adds the LonWorks
' properties last. The common network name comes from the common resource that the model resource
' returns from GetCommonResource. Both the network-name property and GetNetworkObjectName cast
' that resource to ShortStackNetworkVariableStatusResource and read its NetworkName.
#Region " Imports "

Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Host.Shapes.ShapeExplorer
Imports Braretix.Shared.Properties

#End Region

Namespace Configuration.ShortStack.ViewModel

  ''' <summary>
  ''' ShortStackMultiSensorResources ViewModel
  ''' </summary>
  <ResourceBlockInfo(GetType(ShortStackMultiSensor))>
  Public Class ShortStackMultiSensorResourceViewModel
    Inherits ShortStackCommonResourceUserViewModel

#Region "Properties"

    ''' <summary>
    ''' Override of the base implementation that changes the resource according to the model resource when the common resource is set
    ''' </summary>
    ''' <value>The common resource.</value>
    ''' <returns>The common resource.</returns>
    <Category("General")>
    <DisplayName("Common network name")>
    <[ReadOnly](True)>
    <BindableProperty(False)>
    Public Overrides ReadOnly Property CommonNetworkName As GenericProperty(Of String)
      Get
        ' Returns the entry registered under "CommonNetworkName" in InitializeViewProperties; each
        ' getter here depends on its key matching the name given there.
        Return Me.Properties("CommonNetworkName")
      End Get
    End Property

    Public Overrides ReadOnly Property CommonResource As ShortStackResource
      Get
        ' Resolved from the model resource on every read rather than cached, so it reflects
        ' whatever GetCommonResource returns at that moment.
        Return CType(Me.ModelResource, ShortStackMultiSensorResource).GetCommonResource()
      End Get
    End Property

    ''' <summary>
    ''' Values are limited to -500..500 with a default of 0; the units are fixed to the lux
    ''' percentage unit chosen in InitializeViewProperties.
    ''' </summary>
    <Category("Calibration")>
    <DisplayName("Lux offset")>
    <DefaultValue(0I)>
    <Range(-500, 500)>
    Public ReadOnly Property LuxOffset As PropertyWithUnits(Of Integer)
      Get
        Return Me.Properties("LuxOffset")
      End Get
    End Property


    <Category("Calibration")>
    <DisplayName("Sensor temperature offset")>
    <DefaultValue(0)>
    Public ReadOnly Property SensorTemperatureOffset As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("SensorTemperatureOffset")
      End Get
    End Property


    <Category("Calibration")>
    <DisplayName("Remote temperature offset")>
    <DefaultValue(0)>
    Public ReadOnly Property RemoteTemperatureOffset As PropertyWithUnits(Of Single)
      Get
        Return Me.Properties("RemoteTemperatureOffset")
      End Get
    End Property

    <Category("Calibration")>
    <DisplayName("Motion sensitivity")>
    <DefaultValue(1I)>
    <Range(1, 10)>
    Public ReadOnly Property MotionSensitivity As GenericProperty(Of Integer)
      Get
        Return Me.Properties("MotionSensitivity")
      End Get
    End Property

    ''' <summary>
    ''' Unlike RemoteTimeout, this property carries Operational(False); both timeouts get seconds as
    ''' their units in InitializeViewProperties.
    ''' </summary>
    <Category("Options")>
    <DisplayName("Sensor timeout")>
    <DefaultValue(15000I)>
    <Operational(False)>
    Public ReadOnly Property SensorTimeout As PropertyWithUnits(Of Integer)
      Get
        Return Me.Properties("SensorTimeout")
      End Get
    End Property

    <Category("Options")>
    <DisplayName("Remote timeout")>
    <DefaultValue(20000I)>
    Public ReadOnly Property RemoteTimeout As PropertyWithUnits(Of Integer)
      Get
        Return Me.Properties("RemoteTimeout")
      End Get
    End Property


#End Region

#Region "Constructor"

    Public Sub New(owner As ShortStackMultiSensorResource)
      MyBase.New(owner)
    End Sub

#End Region

#Region "Methods"

    Protected Overrides Sub InitializeViewProperties()
      MyBase.InitializeViewProperties()
      With CType(Me.ModelResource, ShortStackMultiSensorResource)
        ' The two temperature offsets take their units from the base units of the matching model
        ' property, while the lux offset and both timeouts use fixed engineering units.
        Me.AddViewModelPropertyWithReference(.SensorTemperatureOffset, New PropertyWithUnits(Of Single)(Me, "SensorTemperatureOffset", DirectCast(.SensorTemperatureOffset, IPropertyWithUnits).BaseUnits.Id))
        Me.AddViewModelPropertyWithReference(.LuxOffset, New PropertyWithUnits(Of Integer)(Me, "LuxOffset", Network.Data.Units.EngineeringUnits.ELUX_PERCENTAGE))
        Me.AddViewModelPropertyWithReference(.RemoteTemperatureOffset, New PropertyWithUnits(Of Single)(Me, "RemoteTemperatureOffset", DirectCast(.RemoteTemperatureOffset, IPropertyWithUnits).BaseUnits.Id))
        ' Motion sensitivity has no units, so it is a plain GenericProperty and is not among the
        ' properties frozen below.
        Me.AddViewModelPropertyWithReference(.MotionSensitivity, New GenericProperty(Of Integer)(Me, "MotionSensitivity"))
        Me.AddViewModelPropertyWithReference(.SensorTimeout, New PropertyWithUnits(Of Integer)(Me, "SensorTimeout", Network.Data.Units.EngineeringUnits.ESECONDS))
        Me.AddViewModelPropertyWithReference(.RemoteTimeout, New PropertyWithUnits(Of Integer)(Me, "RemoteTimeout", Network.Data.Units.EngineeringUnits.ESECONDS))
        ' The initial value comes from GetNetworkObjectName, which reads the same NetworkName
        ' value that is passed here as the reference.
        Me.AddViewModelPropertyWithReference(CType(CommonResource, ShortStackNetworkVariableStatusResource).NetworkName, New GenericProperty(Of String)(Me, "CommonNetworkName", GetNetworkObjectName()))

      End With

      ' This must run after registration because each getter looks its property up by name;
      ' freezing keeps the units chosen above.
      Me.LuxOffset.FreezeUnits = True
      Me.SensorTemperatureOffset.FreezeUnits = True
      Me.RemoteTemperatureOffset.FreezeUnits = True
      Me.SensorTimeout.FreezeUnits = True
      Me.RemoteTimeout.FreezeUnits = True

      ' LonWorks properties are added only after every property of this class exists.
      AddLonWorksProperties()

    End Sub

    Public Overrides Function GetNetworkObjectName() As String
      Return CType(Me.CommonResource, ShortStackNetworkVariableStatusResource).NetworkName.Value
    End Function

#End Region

  End Class
End Namespace
