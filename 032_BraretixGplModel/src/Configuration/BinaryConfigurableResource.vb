' Turns a resource's configuration into one flat byte block and back. Every operation walks
' Properties in the same order and keeps only properties flagged IncludeInBinaryStream, so sizes,
' offsets, reads and writes line up. Reading wraps the incoming bytes in a MemoryStream that each
' property consumes in turn. Writing appends each property's bytes and returns the trimmed buffer.
' Both directions use ConfigurationEndianness.
Imports System.IO
Imports System.Runtime.Serialization

Namespace Configuration
    ''' <summary>
    ''' Base class for resources that should be forward engineerable.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class BinaryConfigurableResource
        Inherits AdvancedConfigurableResource
        Implements IResourcePropertyContainer

#Region "Protected constructor"

        Protected Sub New(index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

        ''' <summary>
        ''' Sum of BinarySize over the included properties; zero when none are included.
        ''' </summary>
        Public ReadOnly Property ConfigurationBinarySize As Integer
            Get
                Dim result As Integer = 0

                For Each prop As ResourceProperty In Me.Properties
                    If prop.IncludeInBinaryStream Then result += prop.BinarySize
                Next

                Return result
            End Get
        End Property
        ''' <summary>
        ''' Little-endian unless overridden; reading and writing both pass it to every property, so
        ''' an override changes both directions.
        ''' </summary>
        Public Overridable ReadOnly Property ConfigurationEndianness As [Shared].Tools.Endianness
            Get
                Return [Shared].Tools.Endianness.LittleEndian
            End Get
        End Property

        Public Overrides Sub AssignConfigurationData(data As IResourceConfigurationData, saveAfter As Boolean)

            Dim binaryData = TryCast(data, IBinaryResourceConfigurationData)
            ' Only binary data is accepted; any other kind throws with both type names in the
            ' message.
            If binaryData Is Nothing Then Throw New ArgumentException(String.Format("Incompatible data type. Expected: {0}, Actual: {1}.", GetType(IBinaryResourceConfigurationData).Name, data.GetType.Name))

            'no need to do extensive checks on data. Checks are automatically done within the system. If issue happen, exception
            'will be thrown.
            Using ms = New MemoryStream(binaryData.BinaryData)
                Me.AssignConfigurationData(ms, saveAfter)
            End Using

        End Sub

        ''' <summary>
        ''' The stream must be a MemoryStream, because each property read is handed it cast to one.
        ''' The read order must match the order in which GetConfigurationData writes.
        ''' </summary>
        Public Overridable Overloads Sub AssignConfigurationData(stream As Stream, saveAfter As Boolean)
            For Each prop As ResourceProperty In Me.Properties
                If prop.IncludeInBinaryStream Then
                    Me.ReadDataPropertyFromStream(CType(stream, MemoryStream), prop, saveAfter)
                End If
            Next
        End Sub

        Protected Overridable Sub ReadDataPropertyFromStream(stream As MemoryStream, prop As ResourceProperty, saveAfter As Boolean)
            prop.ReadBinaryDataFromStream(stream, Me.ConfigurationEndianness, saveAfter)
        End Sub

        Public Overrides Function GetConfigurationData() As IResourceConfigurationData

            Dim result() As Byte
            Using stream = New System.IO.MemoryStream
                For Each prop As ResourceProperty In Me.Properties
                    If prop.IncludeInBinaryStream Then
                        Me.WriteDataPropertyToStream(stream, prop)
                    End If
                Next

                ' GetBuffer returns the whole internal buffer, which is usually longer than the
                ' written data. Shrinking Capacity to Length first makes the returned array
                ' exactly the written bytes.
                stream.Capacity = CInt(stream.Length)
                result = stream.GetBuffer
            End Using

            Return New BinaryResourceConfigurationData(result)
        End Function

        Protected Overridable Sub WriteDataPropertyToStream(stream As MemoryStream, prop As ResourceProperty)
            prop.WriteBinaryDataToStream(stream, Me.ConfigurationEndianness)
        End Sub

        ''' <summary>
        ''' Sums the included sizes before prop. Example: included A (4 bytes), excluded B, included
        ''' C (2 bytes) gives C the offset 4. A property not found among the included ones gets the
        ''' full block size.
        ''' </summary>
        Public Function GetPropertyMemoryOffset(prop As ResourceProperty) As Integer Implements IResourcePropertyContainer.GetPropertyMemoryOffset

            Dim result As Integer = 0
            For Each p As ResourceProperty In Me.Properties
                If p.IncludeInBinaryStream Then
                    If p Is prop Then Exit For
                    result += p.BinarySize
                End If
            Next
            Return result
        End Function

        Public Function GetConfigurationBinarySizeForPlatform(platform As Platforms.Platform)
            Dim result As Integer = 0

            For Each prop As ResourceProperty In Me.Properties
                ' Same sum as ConfigurationBinarySize, but it also skips properties whose
                ' Requirements the platform doesn't support.
                If prop.IncludeInBinaryStream AndAlso platform.SupportsRequirements(prop.Requirements) Then
                    result += prop.BinarySize
                End If
            Next

            Return result
        End Function

        Protected Overrides Function ShouldSerializeProperty(prop As [Shared].Properties.ObjectProperty) As Boolean
            ' ResourceProperty instances decide through CanBeSerialized; every other property kind
            ' follows the base rule.
            If TypeOf prop Is ResourceProperty Then
                Return CType(prop, ResourceProperty).CanBeSerialized
            Else
                Return MyBase.ShouldSerializeProperty(prop)
            End If
        End Function
    End Class
End Namespace
