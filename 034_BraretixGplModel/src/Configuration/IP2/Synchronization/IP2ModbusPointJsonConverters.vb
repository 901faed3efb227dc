' Maps Modbus points and Modbus device resources to and from the JSON used by the GFX API. The
' attribute provider hides internal properties and gives the rest hyphenated names. When a point
' sits under a Modbus device resource, the provider also adds enum maps; the point reader and
' writer use it through ObjectAttributeProvider attributes. The reader reads RegisterType before
' the base pass and translates register type, access type and default value by hand. The writer
' shows Address in hexadecimal and writes a bit point's default value as a boolean. The device
' reader registers the device JSON reader for a read request configuration.
Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' Supplies the attributes from which the point reader and writer below resolve JSON names and
    ''' visibility; IsAssignableFrom lets subclasses of IP2ModbusPoint share them.
    ''' </summary>
    Public Class IP2ModbusPointJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        ''' <inheritdoc/>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2ModbusPoint).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)
            Dim point = TryCast(container, IP2ModbusPoint)
            If Not point Is Nothing Then
                propertyAttributes.AddAttribute(point.ResourceReference, New JsonVisibleAttribute(False))

                propertyAttributes.AddAttribute(point.Id, New JsonVisibleAttribute(False))

                ' These names are what AttributeResolver returns in the reader and writer; for
                ' example, DefaultValue resolves to default-value.
                propertyAttributes.AddAttribute(point.Name, New JsonPropertyNameAttribute("key"))
                propertyAttributes.AddAttribute(point.AddressType, New JsonPropertyNameAttribute("address-type"))
                propertyAttributes.AddAttribute(point.Address, New JsonPropertyNameAttribute("address"))
                propertyAttributes.AddAttribute(point.RegisterType, New JsonPropertyNameAttribute("register-type"))
                propertyAttributes.AddAttribute(point.DataType, New JsonPropertyNameAttribute("data-type"))
                propertyAttributes.AddAttribute(point.AccessType, New JsonPropertyNameAttribute("access-type"))
                propertyAttributes.AddAttribute(point.DefaultValue, New JsonPropertyNameAttribute("default-value"))
                propertyAttributes.AddAttribute(point.DataUnits, New JsonPropertyNameAttribute("data-units"))
                ' UpdateInterval is exposed as polling-interval.
                propertyAttributes.AddAttribute(point.UpdateInterval, New JsonPropertyNameAttribute("polling-interval"))
                propertyAttributes.AddAttribute(point.ValueUnits, New JsonPropertyNameAttribute("units"))
                propertyAttributes.AddAttribute(point.Scale, New JsonPropertyNameAttribute("value-scale"))
                propertyAttributes.AddAttribute(point.Offset, New JsonPropertyNameAttribute("value-offset"))

                ' Enum maps need a device platform, so a point with no IP2ModbusDeviceResource
                ' above it gets only the names set above and no maps.
                Dim resource = point.NearestOwner(Of IP2ModbusDeviceResource)()
                If resource IsNot Nothing Then
                    Dim enumMemberRepresentationMapper = resource.DevicePlatform.DefaultEnumMemberRepresentationMapper
                    propertyAttributes.AddAttribute(point.RegisterType, New JsonEnumMemberRepresentationMapAttribute(enumMemberRepresentationMapper.GetMap(point.RegisterType.ValueType)))
                    propertyAttributes.AddAttribute(point.DataType, New JsonEnumMemberRepresentationMapAttribute(enumMemberRepresentationMapper.GetMap(point.DataType.ValueType)))
                    propertyAttributes.AddAttribute(point.AccessType, New JsonEnumMemberRepresentationMapAttribute(enumMemberRepresentationMapper.GetMap(point.AccessType.ValueType)))
                    propertyAttributes.AddAttribute(point.DataUnits, New JsonEnumMemberRepresentationMapAttribute(enumMemberRepresentationMapper.GetMap(point.DataUnits.ValueType)))
                    propertyAttributes.AddAttribute(point.ValueUnits, New JsonEnumMemberRepresentationMapAttribute(enumMemberRepresentationMapper.GetMap(point.ValueUnits.ValueType)))
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' A <see cref="ComponentJsonReader" /> that can deserialize the JSON properties of any <see cref="IP2ModbusPoint" /> component.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2ModbusPointJsonAttributeProvider))>
    Public Class IP2ModbusPointJsonReader
        Inherits ComponentJsonReader

        ''' <summary>
        ''' Set once ReadRegisterTypeFromJObject has run, whether or not the JSON held the property,
        ''' so ShouldReadProperty then makes the base pass skip RegisterType.
        ''' </summary>
        Private m_RegisterTypeWasRead As Boolean = False

        ''' <summary>
        ''' Gets or sets the <see cref="IP2ModbusPoint"/> instance to deserialize.
        ''' </summary>
        Overloads Public Property ObjectToRead As IP2ModbusPoint
            Get
                Return CType(MyBase.ObjectToRead, IP2ModbusPoint)
            End Get
            Set(value As IP2ModbusPoint)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <inheritdoc/>
        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(IP2ModbusPoint).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc/>
        Protected Overrides Function ShouldReadProperty(prop As ObjectProperty) As Boolean
            ' A refusal from the base class wins; the checks below only narrow what the base
            ' allows.
            If Not MyBase.ShouldReadProperty(prop) Then Return False
            Select Case True
                Case prop Is ObjectToRead.RegisterType
                    Return Not m_RegisterTypeWasRead
                ' Units and scaling are read only when the point reports them applicable;
                ' otherwise their JSON values are ignored.
                Case prop Is ObjectToRead.DataUnits, prop Is ObjectToRead.ValueUnits
                    Return ObjectToRead.AreUnitsApplicable
                Case prop Is ObjectToRead.Scale, prop Is ObjectToRead.Offset
                    Return ObjectToRead.IsScalingAvailable
                Case Else
                    Return True
            End Select
        End Function

        ''' <inheritdoc/>
        Protected Overrides Sub ReadPropertiesFromJObject(node As JContainer)
            ' RegisterType is read ahead of the base pass, so it is already set before any other
            ' property is read; the flag then keeps the base pass from reading it a second time.
            TryReadPropertyFromJObject(ObjectToRead.RegisterType, node)
            MyBase.ReadPropertiesFromJObject(node)
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Sub ReadPropertyFromJObject(prop As ObjectProperty, node As JContainer)
            ' Three properties use hand-written mappings, and every other property goes to the
            ' base reader.
            Select Case True
                Case prop Is ObjectToRead.RegisterType
                    ReadRegisterTypeFromJObject(node)
                Case prop Is ObjectToRead.AccessType
                    ReadAccessTypeFromJObject(node)
                Case prop Is ObjectToRead.DefaultValue
                    ReadDefaultValueFromJObject(node)
                Case Else
                    MyBase.ReadPropertyFromJObject(prop, node)
            End Select
        End Sub

        Private Sub ReadRegisterTypeFromJObject(node As JContainer)
            Dim jsonPropertyName = AttributeResolver.GetJsonPropertyName(ObjectToRead.RegisterType)
            Dim valueName As String = Nothing
            ' If the property is absent, the register type is left unchanged.
            If JsonTools.ReadIfAvailable(node, jsonPropertyName, valueName) Then
                Select Case valueName
                    ' JSON names differ from the enum names: Coils maps to
                    ' ModbusRegisterType.Coil, so a JSON value of Coil would throw below.
                    Case "Coils"
                        ObjectToRead.RegisterType.FastSetValue(ModbusRegisterType.Coil)
                    Case "DiscreteInput"
                        ObjectToRead.RegisterType.FastSetValue(ModbusRegisterType.DiscreteInput)
                    Case "InputRegister"
                        ObjectToRead.RegisterType.FastSetValue(ModbusRegisterType.InputRegister)
                    Case "HoldingRegister"
                        ObjectToRead.RegisterType.FastSetValue(ModbusRegisterType.HoldingRegister)
                    Case Else
                        ' Any other string, for example Holding, raises JSonReadException naming
                        ' the node and the property.
                        Throw New JSonReadException(node, jsonPropertyName, $"{valueName} is not a valid {GetType(ModbusRegisterType).Name} enum member")
                End Select
            End If
            m_RegisterTypeWasRead = True
        End Sub

        Private Sub ReadAccessTypeFromJObject(node As JContainer)
            Dim jsonPropertyName = AttributeResolver.GetJsonPropertyName(ObjectToRead.AccessType)
            Dim valueName As String = Nothing
            If JsonTools.ReadIfAvailable(node, jsonPropertyName, valueName) Then
                Select Case valueName
                    ' Read and Write map to ReadOnly and WriteOnly; an absent property leaves
                    ' AccessType unchanged.
                    Case "Read"
                        ObjectToRead.AccessType.FastSetValue(ModbusPointAccessType.[ReadOnly])
                    Case "Write"
                        ObjectToRead.AccessType.FastSetValue(ModbusPointAccessType.[WriteOnly])
                    Case "ReadWrite"
                        ObjectToRead.AccessType.FastSetValue(ModbusPointAccessType.ReadWrite)
                    Case Else
                        Throw New JSonReadException(node, jsonPropertyName, $"{valueName} is not a valid {GetType(ModbusPointAccessType).Name} enum member")
                End Select
            End If
        End Sub

        Private Sub ReadDefaultValueFromJObject(node As JContainer)
            Dim jsonPropertyName = AttributeResolver.GetJsonPropertyName(ObjectToRead.DefaultValue)
            Dim jsonValue As Object = Nothing
            ' The value is read as Object because the JSON value may be a number, a boolean or
            ' null; if the property is absent, DefaultValue is left unchanged.
            If JsonTools.ReadIfAvailable(Of Object)(node, jsonPropertyName, jsonValue) Then
                Dim value As Single
                If jsonValue Is Nothing Then
                    ' JSON null is stored as NaN, which the writer turns back into null for bit
                    ' points.
                    value = Single.NaN
                Else
                    ' The conversion uses DataType's value at this moment, so if the same JSON
                    ' changes DataType, the result depends on whether DataType was read before
                    ' this property.
                    Select Case ObjectToRead.DataType.Value
                        Case ModbusPointDataType.Bit
                            ' For a Bit point, JSON true gives 1.0F and false gives 0.0F; for
                            ' other types, 12.5 gives 12.5F.
                            value = If(Convert.ToBoolean(jsonValue), 1.0F, 0.0F)
                        Case Else
                            value = Convert.ToSingle(jsonValue)
                    End Select
                End If
                ObjectToRead.DefaultValue.FastSetValue(value)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' A <see cref="ComponentJsonWriter" /> that serializes a <see cref="IP2ModbusPoint" /> component in the GFX API response format.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2ModbusPointJsonAttributeProvider))>
    Public Class IP2ModbusPointJsonWriter
        Inherits ComponentJsonWriter

        ''' <summary>
        ''' Gets or sets the <see cref="IP2ModbusPoint" /> component to serialize.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2ModbusPoint
            Get
                Return CType(MyBase.ObjectToWrite, IP2ModbusPoint)
            End Get
            Set(value As IP2ModbusPoint)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <inheritdoc/>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2ModbusPoint).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc/>
        Protected Overrides Function ShouldWriteProperty(prop As ObjectProperty) As Boolean
            ' Mirrors the reader's filter, so units and scaling are left out of the output when
            ' the point reports them not applicable.
            If Not MyBase.ShouldWriteProperty(prop) Then Return False
            Select Case True
                Case prop Is ObjectToWrite.DataUnits, prop Is ObjectToWrite.ValueUnits
                    Return ObjectToWrite.AreUnitsApplicable
                Case prop Is ObjectToWrite.Scale, prop Is ObjectToWrite.Offset
                    Return ObjectToWrite.IsScalingAvailable
                Case Else
                    Return True
            End Select
        End Function

        ''' <inheritdoc/>
        Protected Overrides Sub BeginWriteToJToken(rootNode As JToken)
            MyBase.BeginWriteToJToken(rootNode)
            ' The hexadecimal attribute exists only between Begin and End, so Address is rendered
            ' in hex in this output and keeps its usual representation elsewhere.
            ObjectToWrite.Address.AddAttribute(New ValueRepresentationAttribute(ValueRepresentation.Hexadecimal))
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Sub EndWriteToJToken(rootNode As JToken)
            MyBase.EndWriteToJToken(rootNode)
            ' Removes the attribute added in BeginWriteToJToken, so the two calls must stay
            ' paired.
            ObjectToWrite.Address.RemoveAttribute(GetType(ValueRepresentationAttribute))
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)
            Select Case True
                ' Only DefaultValue is written by hand; every other property uses the base writer.
                Case prop Is ObjectToWrite.DefaultValue
                    WriteDefaultValueToJObject(node)
                Case Else
                    MyBase.WritePropertyToJObject(prop, node)
            End Select
        End Sub

        ''' <summary>
        ''' For DigitalValue the stored Single is written as a JSON boolean: any value other than 0
        ''' gives true. For example, 1.0 gives true and 0.0 gives false, and NaN, the unset value,
        ''' is written as null. Other types are written as the Single itself.
        ''' </summary>
        Private Sub WriteDefaultValueToJObject(node As JContainer)
            Dim value As Object = ObjectToWrite.DefaultValue.Value
            Dim jsonPropertyName = AttributeResolver.GetJsonPropertyName(ObjectToWrite.DefaultValue)
            ' Only Bit is converted; any other data type writes the Single unchanged, NaN
            ' included.
            Select Case ObjectToWrite.DataType.Value
                Case ModbusPointDataType.Bit
                    If Single.IsNaN(ObjectToWrite.DefaultValue.Value) Then
                        value = Nothing
                    Else
                        value = (ObjectToWrite.DefaultValue.Value <> 0)
                    End If
            End Select
            ' Writes at the path named by the resolved property name, which the provider sets to
            ' default-value.
            JsonTools.WriteElementValueFromPath(node, jsonPropertyName, value)
        End Sub

    End Class

    ''' <summary>
    ''' A <see cref="JsonReader"/> that supports RESTful GFX API serialized responses for <see cref="IP2ModbusDeviceResource"/> objects.
    ''' </summary>
    Public Class IP2ModbusDeviceResourceGfxJsonReader
        Inherits IP2GfxConfigurableResourceJsonReader

        ''' <summary>
        ''' Gets or sets the resource that will be read from JSON.
        ''' </summary>
        Public Overloads Property ObjectToRead As IP2ModbusDeviceResource
            Get
                Return CType(MyBase.ObjectToRead, IP2ModbusDeviceResource)
            End Get
            Set(value As IP2ModbusDeviceResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <inheritdoc/>
        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(IP2ModbusDeviceResource).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc/>
        Protected Overrides Sub ReadConfigration(node As Newtonsoft.Json.Linq.JToken)
            ' Reading the configuration is handed entirely to the Modbus device step below.
            ReadModbusDeviceConfiguration(node)
        End Sub

        Private Sub ReadModbusDeviceConfiguration(node As JToken)
            ' The callback registers IP2ModbusDeviceResourceJsonReader for the resource's runtime
            ' type, so a subclass of IP2ModbusDeviceResource is mapped under its own type.
            ReadRequestConfiguration(node, "Read", Sub(readerResolver)
                                                       readerResolver.RegisterObjectReader(ObjectToRead.GetType(), GetType(IP2ModbusDeviceResourceJsonReader))
                                                   End Sub, True)
        End Sub

    End Class

End Namespace
