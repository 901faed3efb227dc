Imports Newtonsoft.Json.Linq
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Network.Data.Bacnet
Imports Braretix.[Shared].Properties
Imports Braretix.[Shared].Json
Imports Braretix.[Shared].Identity

Namespace Configuration.IP2.Synchronization

    ''' <summary>
    ''' Writer for a network value that targets a remote device: every property is skipped and no
    ''' description is written.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2NetworkValueResourceJsonAttributeProvider), "Write")>
    Public Class IP2NetworkValueResourceBacnetRemoteDeviceJsonWriter
        Inherits IPResourceJsonWriter

        ''' <summary>
        ''' Gets/Sets the object to write.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2BacnetNetworkValueResource
            Get
                ' The cast throws InvalidCastException when the base object is not an
                ' IP2BacnetNetworkValueResource or a type derived from it.
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetNetworkValueResource)
            End Get
            Set(value As IP2BacnetNetworkValueResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <inheritdoc />
        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2BacnetNetworkValueResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' This node only contains the attributes used for actual IP Network synchronization and not the final position of the object in the IP App Data tree
        ''' </summary>
        ''' <remarks>Inheritance rules doesn't allow returning false but not blocking descendants</remarks>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' Every property is skipped, whatever its attribute configuration says.
            Return False
        End Function

        ''' <summary>
        ''' This node only contains the attributes used for actual IP Network synchronization and cannot receive a Path attribute as the final position of the object in the IP App Data tree is unknown
        ''' </summary>
        ''' <remarks>Inheritance rules doesn't allow returning false but not blocking descendants</remarks>
        Protected Overrides Sub WriteDescriptionToJObject(node As JContainer)
        End Sub
    End Class

    ''' <summary>
    ''' Writer for a remote object node. Name and description depend on the Operation, and the
    ''' Policy is written as a key.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2NetworkValueResourceJsonAttributeProvider), "Write")>
    Public Class IP2NetworkValueResourceBacnetRemoteObjectJsonWriter
        Inherits IPResourceJsonWriter

        ''' <summary>
        ''' Gets/Sets the object to write.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2BacnetNetworkValueResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetNetworkValueResource)
            End Get
            Set(value As IP2BacnetNetworkValueResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <inheritdoc />
        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2BacnetNetworkValueResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Selects the properties that should be written
        ''' </summary>
        ''' <returns>
        ''' This node only contains the attributes used for actual IP Network synchronization in the context of an App to App synchronization (where the Operation is set to Remote)
        ''' Name and description properties are only written when the Operation is Remote
        ''' </returns>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' Select Case True with Is compares references, so a case matches only the exact
            ' property instance of ObjectToWrite, not an equal value.
            Select Case True
                Case prop Is ObjectToWrite.ObjectName
                    Return ObjectToWrite.Operation.Value = BacnetIPNetworkValueOperation.RemoteObject
                ' Compared through IPResource so the test uses the member declared there. The
                ' reader sets that same member.
                Case prop Is DirectCast(ObjectToWrite, IPResource).ObjectDescription
                    Return ObjectToWrite.Operation.Value = BacnetIPNetworkValueOperation.RemoteObject
                Case Else
                    ' All other properties follow the base rules.
                    Return MyBase.ShouldWriteProperty(prop)
            End Select
        End Function

        ''' <inheritdoc />
        ''' <remarks>
        ''' Network Policy property contains the name of a Network Policy resource but the JSON uses the key as the reference to the resource
        ''' </remarks>
        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            Select Case True
                Case prop Is ObjectToWrite.Policy
                    ' Only selected Network Policy should be considered during synchronization
                    If ShouldWriteProperty(prop) Then
                        ' Retrieve the key of the Network Policy referenced by the selected index
                        Dim networkPolicyKey = DirectCast(ObjectToWrite.GetNetworkPolicyResource(), IIdentityKeyProvider)?.GetKey()
                        ' A missing or empty key leaves the attribute out. The reader then keeps
                        ' its current Policy instead of setting it to -1.
                        If Not String.IsNullOrEmpty(networkPolicyKey) Then
                            JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), networkPolicyKey)
                        End If
                    End If
                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub

        ''' <summary>
        ''' This node only contains the attributes used for actual IP Network synchronization and not the final position of the object in the IP App Data tree
        ''' </summary>
        ''' <remarks>Inheritance rules doesn't allow returning false but not blocking descendants</remarks>
        Protected Overrides Sub WriteDescriptionToJObject(node As JContainer)
        End Sub
    End Class

    ''' <summary>
    ''' Writer for a single remote property node. Unlike the two resource writers above, it derives
    ''' from ComponentJsonWriter.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2NetworkValueRemotePropertyJsonAttributeProvider))>
    Public Class IP2NetworkValueResourceBacnetRemotePropertyJsonWriter
        Inherits ComponentJsonWriter

        ''' <summary>
        ''' Gets/Sets the object to write.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2NetworkValueRemoteProperty
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2NetworkValueRemoteProperty)
            End Get
            Set(value As IP2NetworkValueRemoteProperty)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <inheritdoc />
        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2NetworkValueRemoteProperty).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Selects the properties that should be written regarding rules from IP Network API documentation
        ''' </summary>
        ''' <returns>
        ''' DataType is only written when it is effective
        ''' FallbackValue is only written when it is effective and the Operation is Read or ReadWrite
        ''' Synchronized is only written when it is effective
        ''' </returns>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            Select Case True
                Case prop Is ObjectToWrite.DataType
                    ' Returning False here skips the base rules. An effective value still has to
                    ' pass the base rules at the end.
                    If Not ObjectToWrite.IsDataTypeEffective Then Return False
                Case prop Is ObjectToWrite.FallbackValue
                    If Not ObjectToWrite.IsFallbackValueEffective Then Return False
                    ' Write-only operations never carry a fallback value, even when it is
                    ' effective.
                    If ObjectToWrite.Operation.Value <> IP2NetworkValueRemotePropertyOperation.Read AndAlso ObjectToWrite.Operation.Value <> IP2NetworkValueRemotePropertyOperation.ReadWrite Then Return False
                Case prop Is ObjectToWrite.Synchronized
                    If Not ObjectToWrite.IsSynchronizedEffective Then Return False
            End Select
            ' Every property reaches this line, including the three above once their checks pass.
            Return MyBase.ShouldWriteProperty(prop)
        End Function

        ''' <param name="node">
        ''' If <paramref name="prop"/> is Fallback Value, a different type is used than <see cref="Single"/>
        ''' It is given by the DataType property
        ''' </param>
        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            Select Case True
                Case prop Is ObjectToWrite.FallbackValue
                    ' We verify that JSON type is using the proper type before writing the value
                    Dim fallbackJValue As Object = ObjectToWrite.FallbackValue.Value
                    ' NaN is written as JSON null and is never converted to a data type.
                    If Single.IsNaN(ObjectToWrite.FallbackValue.Value) Then
                        fallbackJValue = Nothing
                    Else
                        ' Data types not listed here keep the Single value unchanged.
                        Select Case ObjectToWrite.DataType.Value
                            Case Asn.AsnPrimitiveType.Boolean
                                ' Any non-zero value becomes true, e.g. 0.5 gives true and 0 gives
                                ' false.
                                fallbackJValue = ObjectToWrite.FallbackValue.Value <> 0
                            Case Asn.AsnPrimitiveType.Integer
                                ' CInt rounds half to even and throws OverflowException outside
                                ' the Int32 range, e.g. 2.5 gives 2 and 3.5 gives 4.
                                fallbackJValue = CInt(ObjectToWrite.FallbackValue.Value)
                            Case Asn.AsnPrimitiveType.UnsignedInteger, Asn.AsnPrimitiveType.Enumerated
                                ' CUInt rounds the same way and throws OverflowException for
                                ' values below -0.5, e.g. -1 fails.
                                fallbackJValue = CUInt(ObjectToWrite.FallbackValue.Value)
                        End Select
                    End If
                    JsonTools.WriteElementValueFromPath(node, AttributeResolver.GetJsonPropertyName(prop), fallbackJValue)
                Case Else
                    ' No change
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub
    End Class
End Namespace
