' Defines a display component for a numeric relative humidity reading. InitializeProperties
' creates a value holder bound to the Humidity category, a Precision property, a unit mode, and
' Units, which defaults to percent. UpdateConfigurationAttributes then marks the unit object as
' not operational in the Application state. The same update and Save run after deserialization, so
' a loaded component ends with the same attributes as a new one.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Serialization

Namespace Model.Configuration.IP.SmartSense.Default
    ''' <summary>
    ''' SmartSense default component relative humidity display.
    ''' </summary>
    <Serializable()> Public Class SmartSenseRelativeHumidityDisplayComponent
        Inherits SmartSenseDisplayComponent

#Region " Componant "

        ''' <summary>
        ''' This constant is both the name the parameterless constructor passes and the value that
        ''' GetDefaultNameToDisplay returns.
        ''' </summary>
        Public Const DefaultComponentName As String = "Relative Humidity Display"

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

        ''' <summary>
        ''' Precision is hidden from browsing, defaults to 0 and is marked non-operational in the
        ''' Configuration state by its attributes alone; no code here changes that.
        ''' </summary>
        <Browsable(False)>
        <Category("Format")>
        <DisplayName("Decimals")>
        <DefaultValue(0)>
        <ValueRepresentation(ValueRepresentation.None)>
        <Operational(False, PropertyOperationState.Configuration)>
        Public ReadOnly Property Precision() As GenericProperty(Of Integer)
            Get
                Return Me.Properties("Precision")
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
            ' Chains to the name constructor with DefaultComponentName.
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

            ' The property names here are the keys that the public properties pass to
            ' Me.Properties, so renaming only one side breaks that lookup.
            Me.AddProperty(New GenericProperty(Of SmartSenseEntityValueHolder)(Me, "DisplayValue", New SmartSenseEntityValueHolder("Humidity", SmartSenseValueType.Numeric, SmartSenseCategory.Humidity, False, "HumidityValueTemplate")))
            Me.AddProperty(New GenericProperty(Of Integer)(Me, "Precision"))
            Me.AddProperty(New GenericProperty(Of SmartSenseUnitMode)(Me, "UnitMode"))
            Me.AddProperty(New GenericProperty(Of SmartSenseUnit)(Me, "Units", New SmartSenseSingleUnit(EngineeringUnits.percent)))

            ' Runs only after Units is added, since UpdateUnitsAttributes reads Units.Value.
            Me.UpdateConfigurationAttributes()

            Me.Save()
        End Sub

        ' Deserialization
        Protected Overrides Sub OnDeserializationProcessCompleted(ByVal context As DeserializationStreamingContext)
            Try
                ' ManualChange is True during the update and Save; Finally resets it and calls the
                ' base handler even if either step throws.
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
            ' Example: with the default SmartSenseSingleUnit(percent), its ObjectUnit gets
            ' OperationalAttribute(False, Application); if Units held another SmartSenseUnit type,
            ' nothing would be added.
            If Me.Units IsNot Nothing AndAlso TypeOf Me.Units.Value Is SmartSenseSingleUnit Then
                DirectCast(DirectCast(Me.Units.Value, SmartSenseSingleUnit).ObjectUnit, ObjectMember).AddAttribute(New OperationalAttribute(False, PropertyOperationState.Application))
            End If
        End Sub

#End Region ' Private methods section

#Region " Overrides section "

        Protected Overrides Function GetDefaultNameToDisplay() As String
            ' Returns the same constant that the parameterless constructor uses as the name.
            Return DefaultComponentName
        End Function

#End Region ' Overrides section

    End Class

End Namespace
