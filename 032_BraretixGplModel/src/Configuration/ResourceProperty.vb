' Base class for configuration properties that have both a fixed-size binary image and a text
' form. Derived classes supply the byte size and the conversion to and from bytes. This class
' builds stream reading and writing, serialization, property-to-property copying and memory offset
' lookup on top of them. Whether a property takes part in the binary stream depends on its own
' flag and on which requirements are supported by the platform of the owning resource, found by
' walking up the owner chain.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Platforms
Imports System.Globalization

Namespace Configuration
    <ObjectXmlReaderAttribute(GetType(ResourcePropertyXmlReader))>
    <ObjectXmlWriterAttribute(GetType(ResourcePropertyXmlWriter))>
    <DebuggerDisplay("Name: {Name}, Type: {GetType().Name}, Value:{Value}")>
    Public MustInherit Class ResourceProperty
        Inherits ObjectProperty
        Implements IResourcePropertyContainer

        Private m_IncludeInBinaryStream As Boolean = True
        Private m_CanBeSerialized As Boolean = True
        ''' <summary>
        ''' Mirrors whether a ResourceDrivenUserTriggerAttribute is attached. The setter keeps the
        ''' two in step.
        ''' </summary>
        Private m_ResourceDrivenUserTrigger As Boolean
        ''' <summary>
        ''' Created on the first read of Requirements. Nothing means the list was never requested.
        ''' </summary>
        Private m_Requirements As List(Of String)

        Public MustOverride ReadOnly Property BinarySize() As Integer
        Public MustOverride Function GetBinaryData(ByVal endianness As Endianness) As Byte()
        Public MustOverride Sub SetBinaryData(ByVal data() As Byte, ByVal endianness As Endianness, ByVal saveAfter As Boolean)

        Public Property IncludeInBinaryStream() As Boolean
            Get
                ' An explicit false wins over any requirements.
                If Not m_IncludeInBinaryStream Then Return False

                Dim reqInstalled As Boolean = True
                ' With no requirements, no resource owner or no platform, the property is
                ' included. Otherwise every requirement must be supported, and the first
                ' unsupported one excludes the property.
                If m_Requirements IsNot Nothing AndAlso Me.ResourceOwner IsNot Nothing Then
                    Dim resType As Platform = Me.ResourceOwner.DevicePlatform
                    If resType IsNot Nothing Then
                        For Each req As String In m_Requirements
                            If Not resType.SupportsRequirement(req) Then
                                reqInstalled = False
                                Exit For
                            End If
                        Next
                    End If
                End If

                Return reqInstalled
            End Get
            Set(ByVal value As Boolean)
                m_IncludeInBinaryStream = value
            End Set
        End Property

        Public Overridable Property CanBeSerialized() As Boolean
            Get
                Return m_CanBeSerialized
            End Get
            Set(ByVal value As Boolean)
                m_CanBeSerialized = value
            End Set
        End Property

        Public Property ResourceDrivenUserTrigger() As Boolean
            Get
                Return m_ResourceDrivenUserTrigger
            End Get
            Set(ByVal value As Boolean)
                m_ResourceDrivenUserTrigger = value
                If m_ResourceDrivenUserTrigger Then
                    ' The attribute is added or removed along with the flag, so code that reads
                    ' attributes sees the same setting.
                    Me.AddAttribute(New ResourceDrivenUserTriggerAttribute(True))
                Else
                    Me.RemoveAttribute(Of ResourceDrivenUserTriggerAttribute)()
                End If
            End Set
        End Property

        Public ReadOnly Property Requirements() As List(Of String)
            Get
                If m_Requirements Is Nothing Then
                    m_Requirements = New List(Of String)
                End If
                Return m_Requirements
            End Get
        End Property

        Public ReadOnly Property ResourceOwner() As AdvancedConfigurableResource
            Get
                ' A property owned by another property finds the resource by asking that property
                ' in turn. An owner of any other type yields Nothing.
                If TypeOf (Me.Owner) Is AdvancedConfigurableResource Then
                    Return CType(Me.Owner, AdvancedConfigurableResource)
                ElseIf TypeOf (Me.Owner) Is ResourceProperty Then
                    Return CType(Me.Owner, ResourceProperty).ResourceOwner
                End If
                Return Nothing
            End Get
        End Property


        Protected Sub New(ByVal owner As Object, ByVal name As String)
            MyBase.New(owner, name)
        End Sub


        Public Overrides Sub Serialize(ByVal info As System.Runtime.Serialization.SerializationInfo)
            ' Stores the text form under the property's name. A second property with the same name
            ' in one SerializationInfo would make AddValue throw.
            info.AddValue(Name, GetSerializedValue())
        End Sub

        Public Overrides Sub Deserialize(ByVal info As System.Runtime.Serialization.SerializationInfo)
            Dim value As String = String.Empty
            ' A missing entry leaves the current value unchanged.
            If SerializationTools.TryGetElementInSerializationInfo(info, Name, value) Then
                SetSerializedValue(value)
            End If
        End Sub

        Public Overridable Function GetSerializedValue() As String
            If Value Is Nothing Then Return String.Empty
            ' Enums are written as their integer value, so a member with value 2 becomes "2".
            If Me.ValueType.IsEnum Then Return CStr(CInt(Value))
            ' IConvertible values use invariant culture, so numbers such as 1.5 read back the same
            ' in any locale. Other types fall back to ToString.
            If GetType(IConvertible).IsAssignableFrom(Me.ValueType) Then Return CType(Convert.ChangeType(Value, GetType(String), CultureInfo.InvariantCulture), String)

            Return Value.ToString()
        End Function
        Public Function GetSerializedValue(ByVal defaultValue As Object) As String
            Dim value As Object = Me.GetSerializedValue()
            ' An override may return Nothing, and then the default is used. The base version
            ' returns an empty string instead.
            If value Is Nothing Then Return CStr(defaultValue)
            Return CStr(value)
        End Function

        Public Overridable Sub SetSerializedValue(ByVal value As String)
            ' Values that are neither enums nor IConvertible are ignored here. Derived classes
            ' override this method for such types.
            If value Is Nothing Then Return
            If Me.ValueType.IsEnum Then
                ' Enum.Parse accepts either a member name or its number, so both "2" and the
                ' member's name load the same value.
                Me.FastSetValue(System.Enum.Parse(Me.ValueType, value))
            ElseIf GetType(IConvertible).IsAssignableFrom(Me.ValueType) Then
                Me.FastSetValue(System.Convert.ChangeType(value, Me.ValueType, CultureInfo.InvariantCulture))
            End If
        End Sub

        Public Overridable Sub WriteBinaryDataToStream(ByVal stream As System.IO.Stream, ByVal endianness As Endianness)
            Dim data() As Byte = Me.GetBinaryData(endianness)
            stream.Write(data, 0, data.Length)
        End Sub

        Public Sub SetBinaryData(ByVal data() As Byte, ByVal endianness As Endianness, ByVal saveAfter As Boolean, ByVal notifyValueChanged As Boolean)
            SetBinaryData(data, endianness, saveAfter)
            ' The event's old and new values are both the value after loading, since the previous
            ' value is not kept.
            If notifyValueChanged Then OnValueChanged(New PropertyValueChangedEventArgs(Me, Value, Value))
        End Sub

        Public Overridable Sub ReadBinaryDataFromStream(ByVal stream As System.IO.Stream, ByVal endianness As Endianness, ByVal saveAfter As Boolean)
            ' Reads exactly BinarySize bytes. Stream.Read may return fewer than asked, so the loop
            ' runs until the buffer is full and treats a zero return as a truncated stream.
            Dim data(BinarySize - 1) As Byte
            Dim total As Integer = 0
            While total < data.Length
                Dim count As Integer = stream.Read(data, total, data.Length - total)
                If count <= 0 Then Throw New System.IO.EndOfStreamException()
                total += count
            End While
            Me.SetBinaryData(data, endianness, saveAfter)
        End Sub

        Public Overrides Sub CopyTo(ByVal target As ObjectProperty)
            If Not TypeOf target Is ResourceProperty Then
                MyBase.CopyTo(target)
            Else
                Dim previousValue As Object = target.Value
                Dim targetProperty As ResourceProperty = CType(target, ResourceProperty)
                ' Copies through the big-endian binary image, so both properties need matching
                ' layouts. The target saves the copied value, then raises one change event
                ' carrying its value from before the copy.
                targetProperty.SetBinaryData(Me.GetBinaryData(Endianness.Big), Endianness.Big, True)
                targetProperty.OnValueChanged(New PropertyValueChangedEventArgs(targetProperty, previousValue, targetProperty.Value))
            End If
        End Sub

        Public Overridable Function GetMemoryOffset() As Integer
            ' Owners that lay out child properties answer this. A property with any other owner
            ' sits at offset 0.
            Dim memIF As IResourcePropertyContainer = TryCast(Me.Owner, IResourcePropertyContainer)
            If memIF IsNot Nothing Then
                Return memIF.GetPropertyMemoryOffset(Me)
            End If

            Return 0
        End Function

        Public Overridable Function GetPropertyMemoryOffset(ByVal prop As ResourceProperty) As Integer Implements IResourcePropertyContainer.GetPropertyMemoryOffset
            Dim offset As Integer
            Dim foundProperty As Boolean
            For Each p As ResourceProperty In Me.Properties
                ' Only children included in the binary stream take space, so excluded ones shift
                ' no later offsets. An excluded child is never matched and yields -1.
                If p.IncludeInBinaryStream = True Then
                    If p Is prop Then
                        foundProperty = True
                        Exit For
                    End If
                    offset += p.BinarySize
                End If
            Next

            If foundProperty = False Then
                Return -1
            End If

            If TypeOf Me.Owner Is IResourcePropertyContainer Then
                ' Adds this property's own offset, looked up from its owner, so the result is
                ' absolute rather than relative to this property.
                offset += GetMemoryOffset()
            End If

            Return offset
        End Function
    End Class
End Namespace
