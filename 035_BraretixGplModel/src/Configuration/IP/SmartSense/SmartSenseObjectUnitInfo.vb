' Defines two unit-selection variants of SmartSenseUnit. One holds a single engineering unit for
' every measurement system, and the other holds separate US and metric units. Each variant
' registers its named properties in InitializeProperties and then calls Save, and the typed
' constructors chain to the parameterless one before assigning values. The names passed to
' AddProperty are the keys the read-only accessors look up, so the two must change together.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties
Imports Braretix.Network.Data.Units

Namespace Configuration.IP.SmartSense
#Region "Single unit"
  <Serializable()>
  Public Class SmartSenseSingleUnit
    Inherits SmartSenseUnit

  #Region "Variables and Properties"

    ''' <summary>
    ''' Units for both US and SI worlds
    ''' </summary>
    <DisplayName("Unit")>
    <ValueRepresentation(ValueRepresentation.String)>
    <MergeInParent(True)>
    <DefaultValue(95)>
    <XmlElementName("Unit")>
    Public ReadOnly Property ObjectUnit As GenericProperty(Of EngineeringUnits)
      Get
        Return Me.Properties.Item("ObjectUnit")
      End Get
    End Property

  #End Region

  #Region "Construction"

    Public Sub New()
    End Sub

    Public Sub New(ByVal objectUnit As EngineeringUnits)
      ' Chaining to the parameterless constructor runs base construction before the unit value is
      ' assigned.
      Me.New()
      Me.ObjectUnit.Value = objectUnit
    End Sub

    ''' <summary>
    ''' Used when deserializing; values come from the SerializationInfo through the base class, not
    ''' through the typed constructors.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      Me.AddProperty(New GenericProperty(Of Braretix.Network.Data.Units.EngineeringUnits)(Me, "ObjectUnit"))


      ' Save comes after the AddProperty call, so ObjectUnit is already registered when it runs;
      ' the dual variant keeps the same order.
      Me.Save()
    End Sub

  #End Region

  End Class
#End Region

#Region "Dual units"

  <Serializable()>
  Public Class SmartSenseDualUnit
    Inherits SmartSenseUnit

  #Region "Variables and Properties"

    ''' <summary>
    ''' Units for US system
    ''' </summary>
    <DisplayName("US unit")>
    <ValueRepresentation(ValueRepresentation.String)>
    <MergeInParent(True)>
    <DefaultValue(95)>
    <XmlElementName("UsUnit")>
    Public ReadOnly Property UsUnit As GenericProperty(Of EngineeringUnits)
      Get
        Return Me.Properties.Item("UsUnit")
      End Get
    End Property

    ''' <summary>
    ''' Units for SI system
    ''' </summary>
    <DisplayName("Metric unit")>
    <ValueRepresentation(ValueRepresentation.String)>
    <MergeInParent(True)>
    <DefaultValue(95)>
    <XmlElementName("SiUnit")>
    Public ReadOnly Property SiUnit As GenericProperty(Of EngineeringUnits)
      Get
        Return Me.Properties.Item("SiUnit")
      End Get
    End Property

  #End Region

  #Region "Construction"

    Public Sub New()
    End Sub

    Public Sub New(ByVal usUnit As EngineeringUnits, ByVal siUnit As EngineeringUnits)
      Me.New()
      ' The two units are assigned independently; nothing here ties the US unit to the metric one.
      Me.UsUnit.Value = usUnit
      Me.SiUnit.Value = siUnit
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      Me.AddProperty(New GenericProperty(Of Braretix.Network.Data.Units.EngineeringUnits)(Me, "UsUnit"))
      Me.AddProperty(New GenericProperty(Of Braretix.Network.Data.Units.EngineeringUnits)(Me, "SiUnit"))


      Me.Save()
    End Sub

  #End Region

  End Class
#End Region

End Namespace
