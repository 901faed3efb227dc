' Base for ShortStack objects that hold a single constant value. Each derived class supplies how
' the value is read, written and located: its node, its configuration property and its index. This
' base adds an initial value and a controller-specific flag to the properties, and answers
' IPresentValueHolder queries by always reading a refreshed value and formatting it with the
' resource's format when one is set.
Imports System
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf

Namespace Configuration.ShortStack

    <Serializable()>
    Public MustInherit Class ShortStackObjectConstantResource
        Inherits ShortStackObjectResource
        Implements IControllerSpecificValue
        Implements IPresentValueHolder

#Region " Constructor(s) "

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Public Properties "

        Public MustOverride ReadOnly Property Value As TreeNodeBase
        Public MustOverride ReadOnly Property ValueType As ModifiableValueType

        Public ReadOnly Property InitialValue As ScalarProperty
            Get
                Return CType(Properties("InitialValue"), ScalarProperty)
            End Get
        End Property

        Public Overloads ReadOnly Property ControllerSpecific As BooleanProperty Implements IControllerSpecificValue.ControllerSpecific
            Get
                Return CType(Properties("ControllerSpecific"), BooleanProperty)
            End Get
        End Property

#End Region

#Region " Protected Methods "

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Properties.Add(New ScalarProperty(Me, NameOf(InitialValue), ScalarPropertyType.Real32Bits))
            Properties.Add(New BooleanProperty(Me, NameOf(ControllerSpecific)))
            ' The controller-specific flag stays in the model but is left out of the binary
            ' stream.
            ControllerSpecific.IncludeInBinaryStream = False
        End Sub

#End Region

#Region " Public Methods "

        Public MustOverride Function ReadValue(forceRefresh As Boolean) As Double
        Public MustOverride Sub WriteValue(ByVal value As Double)
        Public MustOverride Function GetConfigurationProperty() As IConfigurationProperty
        Public MustOverride Function GetNodeIndex() As Integer

#End Region

#Region " IPresentValueHolder Implementation "

        Private Function IPresentValueHolder_GetValue() As Object Implements IPresentValueHolder.GetValue
            ' Always forces a refresh, so every present-value query reads the current value.
            Return ReadValue(True)
        End Function

        Private Function IPresentValueHolder_GetFormattedValue() As String Implements IPresentValueHolder.GetFormattedValue
            ' The Object result is converted to Single. Without a ResourceFormat, the Single is
            ' returned converted to a string.
            Dim val As Single = IPresentValueHolder_GetValue()
            If (Not ResourceFormat Is Nothing) Then
                Return ResourceFormat.GetFormattedText(val, Project)
            Else
                Return val
            End If
        End Function

        Private Function IPresentValueHolder_GetFormat() As Gpl.Model.Shapes.Blocks.PortFormat Implements IPresentValueHolder.GetFormat
            Return ResourceFormat
        End Function

#End Region

    End Class

End Namespace
