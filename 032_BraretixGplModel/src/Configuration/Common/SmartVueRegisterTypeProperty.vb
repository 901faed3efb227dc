' Groups a register's type, parameter byte and default value as named child elements of a
' structure property, and exposes them as plain values through ISmartVueRegisterParameters.
' Changing Type changes the scalar type of DefaultValue. The typed getters fetch elements by the
' names given at construction, so those names must stay in step.
Imports Braretix.Shared.Properties

Namespace Configuration.Common
    Public Class SmartVueRegisterTypeProperty
        Inherits StructureProperty
        Implements ISmartVueRegisterParameters

        Public ReadOnly Property Type As EnumerationProperty(Of SmartVueRegisterType)
            Get
                Return GetElement("Type")
            End Get
        End Property

        Public ReadOnly Property Parameters As ScalarProperty
            Get
                Return GetElement("Parameters")
            End Get
        End Property

        Public ReadOnly Property DefaultValueProperty As ScalarProperty
            Get
                Return GetElement("DefaultValue")
            End Get
        End Property

        Public Sub New(owner As Object, name As String)
            MyBase.New(owner, name)

            ' Initial state is type Enumeration with a Real32Bits default value; the retyping
            ' handler is not attached yet, so construction does not change it.
            AddNewElement(New EnumerationProperty(Of SmartVueRegisterType)(Me, "Type", SmartVueRegisterType.Enumeration))
            AddNewElement(New ScalarProperty(Me, "Parameters", ScalarPropertyType.UnsignedInteger8Bits))
            AddNewElement(New ScalarProperty(Me, "DefaultValue", ScalarPropertyType.Real32Bits))

            ' Attached after the elements exist, because Type looks up the "Type" element.
            AddHandler Type.ValueChanged, AddressOf OnTypeChanged
        End Sub

        Private Sub OnTypeChanged(sender As Object, e As PropertyValueChangedEventArgs)
            ' Example: setting Type to Value makes DefaultValue a 32-bit real; any other member
            ' makes it an unsigned 32-bit integer.
            Select Case Type.Value
                Case SmartVueRegisterType.Value

                    DefaultValueProperty.Type = ScalarPropertyType.Real32Bits

                Case Else

                    DefaultValueProperty.Type = ScalarPropertyType.UnsignedInteger32Bits

            End Select
        End Sub

        ''' <summary>
        ''' The explicit interface members map plain values onto the Value of each child property,
        ''' so callers through the interface never see the property objects.
        ''' </summary>
        Private Property ISmartVueRegisterParameters_Type As SmartVueRegisterType Implements ISmartVueRegisterParameters.Type
            Get
                Return Type.Value
            End Get
            Set(value As SmartVueRegisterType)
                Type.Value = value
            End Set
        End Property

        Private Property ISmartVueRegisterParameters_Parameters As Integer Implements ISmartVueRegisterParameters.Parameters
            Get
                Return Parameters.Value
            End Get
            Set(value As Integer)
                Parameters.Value = value
            End Set
        End Property

        Private Property ISmartVueRegisterParameters_DefaultValue As Double Implements ISmartVueRegisterParameters.DefaultValue
            Get
                Return DefaultValueProperty.Value
            End Get
            Set(value As Double)
                DefaultValueProperty.Value = value
            End Set
        End Property
    End Class
End Namespace
