' Abstract base for ShortStack points whose present value is held in a network variable.
' Subclasses supply the value type, Read, Write, IsManual, the network variable lookup and the COV
' timing properties. InitializeProperties registers DefaultValue, CovPeriod, CovMinSendTime and
' ControllerSpecific by name, and the typed accessors look them up by those names. Present-value
' queries go through Read with a forced refresh, and the result is formatted with ResourceFormat
' when one is set.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Network.Data.Lon
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack

    <Serializable()>
    Public MustInherit Class ShortStackObjectValueResource
        Inherits ShortStackObjectResource
        Implements INetworkVariableModifiableValue
        Implements Common.IPresentValueHolder


        Public MustOverride ReadOnly Property CovPeriod As DrfConfigurationProperty
        Public MustOverride ReadOnly Property CovMinSendTime As DrfConfigurationProperty

        Public Overloads MustOverride ReadOnly Property ValueType As ModifiableValueType Implements INetworkVariableModifiableValue.ValueType
        Public MustOverride Overloads Sub Write(value As Double, modeIsManual As Boolean) Implements INetworkVariableModifiableValue.Write
        Public MustOverride Overloads Function Read(forceRefresh As Boolean) As Object Implements INetworkVariableModifiableValue.Read
        Public MustOverride Overloads Function IsManual(forceRefresh As Boolean) As Boolean Implements INetworkVariableModifiableValue.IsManual
        Public MustOverride Overloads Function GetNetworkVariable() As INetworkVariable

        Public ReadOnly Property DefaultValue As ScalarProperty
            Get
                ' Looks up the name registered in InitializeProperties. The cast requires the
                ' stored property to be a ScalarProperty.
                Return DirectCast(Properties("DefaultValue"), ScalarProperty)
            End Get
        End Property

        Public ReadOnly Property ControllerSpecific As BooleanProperty
            Get
                ' Depends on the "ControllerSpecific" entry added in InitializeProperties.
                Return DirectCast(Properties("ControllerSpecific"), BooleanProperty)
            End Get
        End Property

        Protected Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Created as a 32-bit real. Subclasses may retype it after this call.
            Properties.Add(New ScalarProperty(Me, "DefaultValue", ScalarPropertyType.Real32Bits))
            ' These two are registered here, but the Boolean subclass overrides the CovPeriod and
            ' CovMinSendTime accessors to read the common resource's properties instead.
            Properties.Add(New DrfConfigurationProperty(Me, "CovPeriod"))
            Properties.Add(New DrfConfigurationProperty(Me, "CovMinSendTime"))
            Properties.Add(New BooleanProperty(Me, "ControllerSpecific"))
            ' ControllerSpecific is kept out of the binary stream; the other properties here keep
            ' their default setting.
            ControllerSpecific.IncludeInBinaryStream = False
            ' Save runs only after all four properties are added and ControllerSpecific's stream
            ' setting is applied.
            Save()
        End Sub

        Private Function GetValue() As Object Implements Common.IPresentValueHolder.GetValue
            ' Always forces a refresh, so every present-value query reads from the device.
            Return Read(True)
        End Function

        Private Function GetFormattedValue() As String Implements Common.IPresentValueHolder.GetFormattedValue
            ' Read returns Object, and this relies on an implicit conversion to Single.
            Dim value As Single = GetValue()

            ' With no format set, the Single is implicitly converted to String on return. For
            ' example, 1 becomes "1".
            If ResourceFormat IsNot Nothing Then
                Return ResourceFormat.GetFormattedText(value, Project)
            Else
                Return value
            End If
        End Function

        ''' <summary>
        ''' May return Nothing. GetFormattedValue then falls back to the plain conversion.
        ''' </summary>
        Private Function GetFormat() As PortFormat Implements Common.IPresentValueHolder.GetFormat
            Return ResourceFormat
        End Function

    End Class

End Namespace
