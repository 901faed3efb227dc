' Defines a display component that shows a numeric CO2 reading with a single, fixed unit.
' InitializeProperties creates three properties: a value holder bound to the CO2Level category, a
' unit mode, and Units, which defaults to parts per million. UpdateConfigurationAttributes then
' marks the unit object as not operational in the Application state. The same update runs both
' after creation and after deserialization, so both paths end with the same attributes.
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Model.Configuration.IP.SmartSense.Default

    ''' <summary>
    ''' SmartSense default component CO2 level display.
    ''' </summary>
    <Serializable()> Public Class SmartSenseCO2LevelDisplayComponent
        Inherits SmartSenseDisplayComponent

#Region " Componant "

        ''' <summary>
        ''' This constant is both the default name passed by the parameterless constructor and the
        ''' value that GetDefaultNameToDisplay returns.
        ''' </summary>
        Public Const DefaultComponentName As String = "CO2 Display"

#End Region ' Componant

#Region " Public Properties "

        <Category("Display value")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property DisplayValue() As GenericProperty(Of SmartSenseEntityValueHolder)
            Get
                Return Me.Properties("DisplayValue")
            End Get
        End Property

        <Category("Format")>
        <DisplayName("Unit mode")>
        <DefaultValue(SmartSenseUnitMode.DefaultUnit)>
        <Operational(False, PropertyOperationState.Application)>
        Public ReadOnly Property UnitMode() As GenericProperty(Of SmartSenseUnitMode)
            Get
                Return Me.Properties("UnitMode")
            End Get
        End Property

        <Category("Format")>
        <MergeInParent(True)>
        <Braretix.Shared.Properties.XmlElementName("")>
        Public ReadOnly Property Units() As GenericProperty(Of SmartSenseUnit)
            Get
                Return Me.Properties("Units")
            End Get
        End Property

#End Region ' Public Properties

#Region " Construction "

        ' Constructor
        Public Sub New()
            ' MyClass.New chains to this class's own name constructor with DefaultComponentName.
            MyClass.New(DefaultComponentName)
        End Sub

        ' Constructor
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' The property names given here are the keys that the public properties pass to
            ' Me.Properties, so both must change together.
            Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "DisplayValue", New SmartSenseEntityValueHolder("CO2", SmartSenseValueType.Numeric, SmartSenseCategory.CO2Level, False, "CO2LevelValueTemplate")))
            Me.AddProperty(New GenericProperty(Of SmartSenseUnitMode)(Me, "UnitMode"))
            Me.AddProperty(New GenericProperty(Of SmartSenseUnit)(Me, "Units", New SmartSenseSingleUnit(EngineeringUnits.partsPerMillion)))

            ' Attributes are updated only after Units exists, because UpdateUnitsAttributes reads
            ' Units and its value.
            Me.UpdateConfigurationAttributes()

            Me.Save()
        End Sub

        ' Deserialization
        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            Try
                ' ManualChange stays True while the attributes are updated and saved; the Finally
                ' block resets it and still calls the base handler even if either step throws.
                Me.ManualChange = True

                Me.UpdateConfigurationAttributes()

                Me.Save()
            Finally
                Me.ManualChange = False

                MyBase.OnDeserializationProcessCompleted(context)
            End Try
        End Sub
#End Region ' Construction

#Region " Private methods section "

        Private Sub UpdateConfigurationAttributes()
            Me.UpdateUnitsAttributes()
        End Sub

        Private Sub UpdateUnitsAttributes()
            ' Only a SmartSenseSingleUnit has its ObjectUnit marked; any other unit type, or a
            ' missing Units property, is left as it is.
            If Me.Units IsNot Nothing AndAlso TypeOf Me.Units.Value Is SmartSenseSingleUnit Then
                DirectCast(DirectCast(Me.Units.Value, SmartSenseSingleUnit).ObjectUnit, ObjectMember).AddAttribute(New OperationalAttribute(False, PropertyOperationState.Application))
            End If
        End Sub

#End Region ' Private methods section

#Region " Overrides section "

        Protected Overrides Function GetDefaultNameToDisplay() As String
            Return DefaultComponentName
        End Function

#End Region ' Overrides section

    End Class

End Namespace
