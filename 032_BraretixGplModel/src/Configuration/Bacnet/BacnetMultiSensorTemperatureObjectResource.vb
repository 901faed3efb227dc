' Models the sensor temperature BACnet object of a multi-sensor. BacnetMultiSensorResource creates
' it, names it, sets its ObjectUnit and relates to it as the source of an Association relation.
' Its BACnet object identifier is computed from its index, and its default display name is taken
' from the related parent. The base units of CovIncrement follow ObjectUnit; they are recomputed
' whenever ObjectUnit changes and again after deserialization, because they are not set in
' InitializeProperties.
#Region " Imports "

Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Bacnet
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.Files
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties

#End Region

Namespace Configuration.Bacnet
  <Serializable(), Description("Multi Sensor Temperature Object")> _
 <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic), _
  FixedResourceQuantity(Int32.MaxValue)> _
  Public Class BacnetMultiSensorTemperatureObjectResource
    Inherits BacnetObjectResource

    ''' <summary>
    ''' The instance number is 7001 + Index * 100. For example, index 0 gives 7001 and index 2 gives
    ''' 7201.
    ''' </summary>
    Private Const ObjectInstanceIdOffset As Integer = 7001
    Private Const IndexOffsetMultiplier As Integer = 100

#Region " Properties "
    ''' <summary>
    ''' Each getter casts the property that InitializeProperties registers under the same key.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As StringProperty
      Get
        Return CType(Me.Properties("ObjectName"), StringProperty)
      End Get
    End Property
    Public ReadOnly Property ObjectUnit As ScalarProperty
      Get
        Return CType(Me.Properties("ObjectUnit"), ScalarProperty)
      End Get
    End Property
    Public ReadOnly Property CovPeriod As ScalarWithUnitsProperty
      Get
        Return CType(Me.Properties("CovPeriod"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property CovMinSendTime As ScalarWithUnitsProperty
      Get
        Return CType(Me.Properties("CovMinSendTime"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public ReadOnly Property CovIncrement As ScalarWithUnitsProperty
      Get
        Return CType(Me.Properties("CovIncrement"), ScalarWithUnitsProperty)
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As ScalarProperty
      Get
        Return CType(Me.Properties("ObjectType"), ScalarProperty)
      End Get
    End Property
    Public Overrides ReadOnly Property Visible As BooleanProperty
      Get
        Return CType(Properties("Visible"), BooleanProperty)
      End Get
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Always returns Analog, which decides which branch GetObjectIdentifier takes.
    ''' </summary>
    Public Overrides Function GetObjectType() As BacnetObjectType
      Return BacnetObjectType.Analog
    End Function
#End Region

#Region " Constructors "

    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Deserialization Constructor.
    ''' </summary>
    ''' <param name="info">Serialized Data</param>
    ''' <param name="context">Streamed Context</param>
    ''' <remarks>Call the base constructor</remarks>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region " Overridden from Resource"

    Protected Overrides Sub InitializeProperties()

      Me.Properties.Add(New StringProperty(Me, "ObjectName", 32))
      'configured by MultiSensorResource
      Me.Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
      ' The COV period and minimum send time are unsigned 16-bit values with SECONDS units.
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.SECONDS)))
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.SECONDS)))
      ' No base units are given here. UpdateCovIncrementUnit derives them from ObjectUnit.
      Me.Properties.Add(New ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))
      Me.Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
      Me.Properties.Add(New BooleanProperty(Me, "Visible"))
      ' Visible is kept out of the binary stream, so it is held only in the model.
      Visible.IncludeInBinaryStream = False

      ' Defaults are a 5 s minimum send time, a 300 s COV period and an increment of 1.0. The
      ' increment's units are then frozen.
      Me.CovMinSendTime.Value = 5.0
      Me.CovPeriod.Value = 300.0
      Me.CovIncrement.Value = 1.0
      Me.CovIncrement.FreezeUnits = True

      Me.Save()

    End Sub


    Public Overrides Function GetDefaultNameToDisplay() As String

      ' When a relation targets this object, the parent's default name is used. The first
      ' relation's source is cast to BacnetMultiSensorResource, which throws InvalidCastException
      ' if it is any other type.
      If GetRelationsAsTarget.Count > 0 Then
        Return CType(GetRelationsAsTarget()(0).FromResource, BacnetMultiSensorResource).GetDefaultNameToDisplay()
      Else
        Return MyBase.GetDefaultNameToDisplay
      End If

    End Function

    ''' <summary>
    ''' Gets the objectIdentifier - modified to return the correct instance depending on the index
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
      ' Because GetObjectType returns Analog here, Case Else is taken, giving an AnalogInput
      ' identifier with instance 7001 + Index * 100.
      Select Case GetObjectType()

        Case BacnetObjectType.Binary
          Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.BinaryInput, ObjectInstanceIdOffset + Index * IndexOffsetMultiplier)

        Case BacnetObjectType.MultiState
          Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput, ObjectInstanceIdOffset + Index * IndexOffsetMultiplier)

        Case Else
          Return New ObjectIdentifier(Braretix.Network.Data.Bacnet.ObjectType.AnalogInput, ObjectInstanceIdOffset + Index * IndexOffsetMultiplier)
      End Select

    End Function

    ''' <summary>
    ''' Handles a property value change inside this
    ''' resource.
    ''' </summary>
    ''' <param name="e">The arguments that hold what property and value have changed.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnResourcePropertyChanged(ByVal e As ResourcePropertyChangedEventArgs)
      MyBase.OnResourcePropertyChanged(e)

      ' This is a Boolean Select Case: it acts only when the changed property is the same
      ' ObjectUnit instance, compared by reference.
      Select Case e.Property Is ObjectUnit
        Case True
          UpdateCovIncrementUnit()
      End Select
    End Sub

    ''' <summary>
    ''' The base units of CovIncrement are recomputed from the loaded ObjectUnit after
    ''' deserialization, since they are not stored by InitializeProperties.
    ''' </summary>
    Protected Overrides Sub OnAfterDeserialization(ByVal info As SerializationInfo)
      MyBase.OnAfterDeserialization(info)
      UpdateCovIncrementUnit()
    End Sub
    Private Sub UpdateCovIncrementUnit()
      ' ObjectUnit holds an EngineeringUnits code as a Double. NoUnits clears the base units; any
      ' other code is rounded with CInt and looked up in UnitsManager.
      If ObjectUnit.Value = CDbl(EngineeringUnits.NoUnits) Then
        'Special case: COV increment unit must always be a NO_UNIT (it can't be fahrenheit or celsius unit)
        CovIncrement.SetBaseUnits(Nothing)
      Else
        CovIncrement.SetBaseUnits(UnitsManager.GetUnit(CInt(ObjectUnit.Value)))
      End If

      ' A change notification is raised even though the value is unchanged, so listeners pick up
      ' the new units.
      CovIncrement.NotifyValueChanged(CovIncrement, Nothing)

    End Sub

#End Region

  End Class
End Namespace
