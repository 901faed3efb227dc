' Holds the parameters that describe one BACnet object in the configuration: a name created with
' size 32, an engineering unit, COV timing and increment, an object type and a visibility flag.
' Visible is never serialized itself, but it forces ObjectType to 255 when the structure is turned
' into bytes while hidden. The unit drives the units of CovIncrement whether it is changed through
' a value change or loaded from binary data.
#Region "Imports"

Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Tools
Imports Braretix.Gpl.Model.Configuration.Common

#End Region

Namespace Configuration.Bacnet
Public Class BacnetObjectParametersProperty
    Inherits StructureProperty

#Region "Properties"

    Public ReadOnly Property ObjectName As StringProperty
        Get
            Return GetElement(Of StringProperty)("ObjectName")
        End Get
    End Property

    Public ReadOnly Property ObjectUnit As ScalarProperty
        Get
            Return GetElement(Of ScalarProperty)("ObjectUnit")
        End Get
    End Property

    Public ReadOnly Property CovPeriod As ScalarWithUnitsProperty
        Get
            Return GetElement(Of ScalarWithUnitsProperty)("CovPeriod")
        End Get
    End Property

    Public ReadOnly Property CovMinSendTime As ScalarWithUnitsProperty
        Get
            Return GetElement(Of ScalarWithUnitsProperty)("CovMinSendTime")
        End Get
    End Property

    Public ReadOnly Property CovIncrement As ScalarWithUnitsProperty
        Get
            Return GetElement(Of ScalarWithUnitsProperty)("CovIncrement")
        End Get
    End Property

    Public ReadOnly Property ObjectType As ScalarProperty
        Get
            Return GetElement(Of ScalarProperty)("ObjectType")
        End Get
    End Property

    Public ReadOnly Property Visible As BooleanProperty
        Get
            Return GetElement(Of BooleanProperty)("Visible")
        End Get
    End Property

#End Region

#Region "Constructor"
    Sub New(owner As Object, name As String)
        MyBase.New(owner, name)

        AddNewElement(New StringProperty(Me, "ObjectName", 32))

        AddNewElement(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
        ' Both COV times are in seconds and frozen to that unit. CovIncrement starts without a
        ' unit and later takes the object's unit.
        AddNewElement(New ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
        AddNewElement(New ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.Seconds)))
        AddNewElement(New ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))
        AddNewElement(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
        AddNewElement(New BooleanProperty(Me, "Visible"))

        ' Defaults: no units, a 5-second minimum send time, a 300-second COV period, an increment
        ' of 1 and a hidden object.
        ObjectUnit.Value = EngineeringUnits.NoUnits
        CovPeriod.FreezeUnits = True
        CovMinSendTime.Value = 5  ' default value
        CovPeriod.Value = 300     ' default value
        CovMinSendTime.FreezeUnits = True
        CovIncrement.FreezeUnits = True
        CovIncrement.Value = 1
        ObjectType.Value = 255    ' Null
        ' Visible adds no bytes of its own; its only effect on the binary data is through
        ' GetBinaryData.
        Visible.IncludeInBinaryStream = False
        Visible.Value = False

        Save()

    End Sub
#End Region

    ''' <summary>
    ''' Writes 255 into ObjectType itself before serializing. The change stays in the model after a
    ''' hidden object is written and is not restored if Visible is later set.
    ''' </summary>
    Public Overrides Function GetBinaryData(endianness As Endianness) As Byte()
        If Visible.Value = False Then
            ObjectType.Value = 255  ' Null
        End If
        Return MyBase.GetBinaryData(endianness)
    End Function

    ''' <summary>
    ''' The unit is captured before loading because the base overwrites it. CovIncrement units are
    ''' rebuilt on every load. An ObjectUnit change notification carrying the old and new values is
    ''' raised only when the loaded unit differs from the captured one.
    ''' </summary>
    Public Overrides Sub SetBinaryData(data() As Byte, endianness As Endianness, saveAfter As Boolean)
        Dim oldValue As Double = ObjectUnit.Value
        MyBase.SetBinaryData(data, endianness, saveAfter)
        UpdateCovIncrementUnit()
        If oldValue <> ObjectUnit.Value Then
            ObjectUnit.NotifyValueChanged(ObjectUnit, New [Shared].Properties.PropertyValueChangedEventArgs(ObjectUnit, oldValue, ObjectUnit.Value))
        End If
    End Sub

    ''' <summary>
    ''' Base handling runs first, and only a change of ObjectUnit triggers the CovIncrement unit
    ''' sync.
    ''' </summary>
    Protected Overrides Sub OnValueChanged(e As [Shared].Properties.PropertyValueChangedEventArgs)
        MyBase.OnValueChanged(e)
        If e.Property Is ObjectUnit Then
            UpdateCovIncrementUnit()
        End If
    End Sub

    ''' <summary>
    ''' NoUnits clears CovIncrement's base unit; any other value is cast to an engineering unit and
    ''' looked up. The notification without event data tells listeners to refresh CovIncrement even
    ''' though its number did not change.
    ''' </summary>
    Private Sub UpdateCovIncrementUnit()
        If ObjectUnit.Value = EngineeringUnits.NoUnits Then
            CovIncrement.SetBaseUnits(Nothing)
        Else
            CovIncrement.SetBaseUnits(UnitsManager.GetUnit(CType(ObjectUnit.Value, EngineeringUnits)))
        End If
        CovIncrement.NotifyValueChanged(CovIncrement, Nothing)
    End Sub

End Class
End Namespace
