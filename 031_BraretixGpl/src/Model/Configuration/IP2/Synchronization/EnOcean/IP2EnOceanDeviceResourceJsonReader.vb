' Reads an IP2EnOceanDeviceResource and its points from controller JSON, using the names set by
' IP2EnOceanDeviceResourceJsonAttributeProvider. The device type is read ahead of the other
' properties, and a flag then stops the base loop from reading it again. Points are matched to
' JSON items by name, either inside an array or as object members, and each one is read with the
' current reader resolver. The device type arrives as a hex string and is turned into the integer
' form the model stores.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Shared
Imports Braretix.Shared.Json
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Newtonsoft.Json.Linq
Imports System.Globalization
Imports System.Reflection

Namespace Model.Configuration.IP2.Synchronization.EnOcean

    ''' <summary>
    ''' Implements an Json Reader for Enocean Device Resource
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2EnOceanDeviceResourceJsonAttributeProvider))>
    Public Class IP2EnOceanDeviceResourceJsonReader
        Inherits IPResourceJsonReader

#Region "Fields"

        ''' <summary>
        ''' Set once ReadDeviceType has run, whether or not the JSON held a device type.
        ''' ShouldReadProperty uses it to skip DeviceType afterwards.
        ''' </summary>
        Private m_DeviceTypeWasRead As Boolean = False

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Object to Read
        ''' </summary>
        Public Shadows Property ObjectToRead As IP2EnOceanDeviceResource
            Get
                Return CType(MyBase.ObjectToRead, IP2EnOceanDeviceResource)
            End Get
            Set(value As IP2EnOceanDeviceResource)
                MyBase.ObjectToRead = value
            End Set
        End Property

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property DefaultJsonReaderTypeResolver As JsonReaderTypeResolver
            Get
                Dim resolver = MyBase.DefaultJsonReaderTypeResolver
                ' Each get extends the base resolver with the assembly that contains this class,
                ' which is where the EnOcean point reader is declared.
                resolver.ReadFromAssembly(Assembly.GetExecutingAssembly())

                Return resolver
            End Get
        End Property

#End Region

#Region "Overrides Methods"

        ''' <inheritdoc/>
        Public Overrides Function CanRead(ByVal objectType As System.Type) As Boolean
            Return GetType(IP2EnOceanDeviceResource).IsAssignableFrom(objectType)
        End Function

        ''' <inheritdoc/>
        Protected Overrides Function ShouldReadProperty(ByVal prop As ObjectProperty) As Boolean
            If Not MyBase.ShouldReadProperty(prop) Then
                Return False
            Else
                ' This is a reference comparison, so only the DeviceType property object of the
                ' resource being read is gated by the flag.
                Select Case prop Is ObjectToRead.DeviceType
                    Case True : Return Not m_DeviceTypeWasRead
                    Case Else : Return True
                End Select
            End If
        End Function

        ''' <inheritdoc/>
        Protected Overrides Sub ReadPropertiesFromJObject(ByVal node As Newtonsoft.Json.Linq.JContainer)
            'DeviceType is Needed For Device Points
            TryReadPropertyFromJObject(ObjectToRead.DeviceType, node)
            ' Reading the device type here, before the base loop, together with the flag, makes it
            ' read exactly once and ahead of Points.
            MyBase.ReadPropertiesFromJObject(node)
        End Sub

        ''' <inheritdoc/>
        Protected Overrides Sub ReadPropertyFromJObject(ByVal prop As ObjectProperty, ByVal node As Newtonsoft.Json.Linq.JContainer)
            ' Select Case True picks the first matching branch. DeviceType and Points get custom
            ' handling, and every other property goes to the base.
            Select Case True
                Case prop Is ObjectToRead.DeviceType : ReadDeviceType(prop, node)
                Case prop Is ObjectToRead.Points : ReadPoints(prop, node)
                Case Else : MyBase.ReadPropertyFromJObject(prop, node)
            End Select
        End Sub

#End Region

#Region "Private Methods"

        Private Sub ReadDeviceType(ByVal prop As ObjectProperty, ByVal parentNode As JContainer)

            ' SelectToken finds the value under the provider's name, for example device-type, and
            ' Parent is its JProperty. When the key is absent, the property keeps its current
            ' value.
            Dim jname As JProperty = DirectCast(parentNode.SelectToken(AttributeResolver.GetJsonPropertyName(prop))?.Parent, JProperty)
            If Not jname Is Nothing Then
                Dim jvalue As String = jname.Value.ToString()
                Dim enumValue As Integer = ConvertDeviceType(jvalue)
                prop.FastSetValue(enumValue)
            End If
            m_DeviceTypeWasRead = True
        End Sub

        ''' <summary>
        ''' Reads the Points Object into deviceResource.Points
        ''' </summary>
        ''' <param name="prop">Points Object</param>
        ''' <param name="node">Json Node</param>
        Private Sub ReadPoints(ByVal prop As ObjectProperty, ByVal node As JContainer)

            ' The points node may be an array of objects, or an object whose members are named
            ' after the points.
            Dim pointsJItems As JContainer = DirectCast(node.SelectToken(AttributeResolver.GetJsonPropertyName(prop)), JContainer)

            'Foreach EnOceanPoint in the device resource, read it
            For Each enOceanPoint As IP2EnOceanPoint In ObjectToRead.Points.Value

                ' Only points already present in Points.Value are filled; JSON items with no
                ' matching point are ignored.
                Dim enOceanPointJItem As JContainer
                If TypeOf pointsJItems Is JArray Then
                    ' The item names its point under the JSON name the point's own attribute
                    ' provider gives Name.
                    Dim pointAttributes As New JsonAttributeResolver()
                    Call New IP2EnOceanPointJsonAttributeProvider().GetPropertiesAttributes(enOceanPoint, pointAttributes.PropertyExternalAttributes)
                    Dim nameKey As String = pointAttributes.GetJsonPropertyName(enOceanPoint.Name)
                    enOceanPointJItem = pointsJItems.Children(Of JObject)().FirstOrDefault(
                        Function(item) String.Equals(item.Value(Of String)(nameKey), CStr(enOceanPoint.Name.Value)))
                Else
                    ' In the object form, the point's name is used directly as the JSON path.
                    enOceanPointJItem = DirectCast(pointsJItems.SelectToken(enOceanPoint.Name.Value), JContainer)
                End If

                ' The shared ReaderResolver lets the point's own reader, with its attribute
                ' provider, map the point's keys.
                ObjectJsonHelper.ReadFromJToken(enOceanPoint, enOceanPointJItem, ReaderResolver)
            Next
        End Sub


        ''' <summary>
        ''' Convert the HexString to the enOcean device type
        ''' </summary>
        ''' <param name="deviceTypeHexString">Hex string that represent the device type</param>
        ''' <returns></returns>
        Private Function ConvertDeviceType(ByVal deviceTypeHexString As String) As Integer
            ' Add the discriminator part of the device type to be converted into an integer as expect by the model
            Dim bytes As Byte() = BinaryConverter.GetBytes(
                                            CLng(Integer.Parse(deviceTypeHexString + "00", NumberStyles.AllowHexSpecifier)),
                                            4, Endianness.BigEndian)

            ' For example, 12AB34 becomes 12AB3400, the integer 0x12AB3400, with big-endian bytes
            ' 12 AB 34 00; read little-endian, these give 0x0034AB12. The writer emits the hex
            ' form of the equipment profile with dashes removed.
            Return BinaryConverter.ToInt32(bytes, Endianness.LittleEndian)
        End Function

#End Region

    End Class
End Namespace
