' Maps resource type full names between IP2 classes and their IP equivalents, in both directions.
' The lookup uses a fixed list built once by the shared constructor. GetTypeFullName first treats
' the name as an IP2 name and returns the IP name, then treats it as an IP name and returns the
' IP2 name, and otherwise throws.
Namespace Compatibility.IP2

    Public Class IP2TypesConverterHelper

        ''' <summary>
        ''' An immutable pair holding one IP2 type full name and its IP counterpart, both set only
        ''' by the constructor.
        ''' </summary>
        Private Class Mapping

            Private _IP2TypeFullname As String
            Public ReadOnly Property IP2TypeFullname As String
                Get
                    Return _IP2TypeFullname
                End Get
            End Property

            Private _IPTypeFullName As String
            Public ReadOnly Property IPTypeFullName As String
                Get
                    Return _IPTypeFullName
                End Get
            End Property

            Public Sub New(ip2Type As String, ipType As String)
                _IP2TypeFullname = ip2Type
                _IPTypeFullName = ipType
            End Sub

        End Class

        Private Class MappingCollection
            Inherits List(Of Mapping)
        End Class

        ''' <summary>
        ''' Filled by the shared constructor before the class is first used; nothing here changes it
        ''' later.
        ''' </summary>
        Private Shared _IP2VsIPPTypeNameMap As New MappingCollection()

        Shared Sub New()
            InitializeTypeFullNameConversionMap()
        End Sub

        Private Shared Sub InitializeTypeFullNameConversionMap()

            _IP2VsIPPTypeNameMap.Add(New Mapping(GetType(Configuration.IP2.IP2BacnetAnalogValueResource).FullName, GetType(Configuration.IP.BacnetIPAnalogValueResource).FullName))
            _IP2VsIPPTypeNameMap.Add(New Mapping(GetType(Configuration.IP2.IP2BacnetBinaryValueResource).FullName, GetType(Configuration.IP.BacnetIPBinaryValueResource).FullName))
            _IP2VsIPPTypeNameMap.Add(New Mapping(GetType(Configuration.IP2.IP2BacnetMultiStateValueResource).FullName, GetType(Configuration.IP.BacnetIPMultiStateValueResource).FullName))
            ' This pair maps to the general InternalVariableResource, so converting that name
            ' gives IP2ControlNumericVariableResource.
            _IP2VsIPPTypeNameMap.Add(New Mapping(GetType(Configuration.IP2.IP2ControlNumericVariableResource).FullName, GetType(Configuration.InternalVariableResource).FullName))
            _IP2VsIPPTypeNameMap.Add(New Mapping(GetType(Configuration.IP2.IP2BacnetHardwareOutputResource).FullName, GetType(Configuration.IP.BacnetIPHardwareOutputResource).FullName))

        End Sub

        Public Shared Function GetTypeFullName(typeFullName As String) As String
            ' Names are compared case-insensitively with the invariant culture, and the first
            ' matching pair wins.
            Dim typeMap As Mapping = _IP2VsIPPTypeNameMap.Where(Function(m) String.Equals(typeFullName, m.IP2TypeFullname, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault()
            If typeMap IsNot Nothing Then
                Return typeMap.IPTypeFullName
            End If

            ' For example, the IP BACnet binary value full name fails the IP2 search above and
            ' matches here, returning the IP2 binary value name.
            typeMap = _IP2VsIPPTypeNameMap.Where(Function(m) String.Equals(typeFullName, m.IPTypeFullName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault()
            If typeMap IsNot Nothing Then
                Return typeMap.IP2TypeFullname
            End If

            ' Names in neither column throw, so callers such as FixResourceReferences must only
            ' pass mapped types.
            Throw New NotSupportedException($"The type {typeFullName} can not be converted since it has no equivalent type.")
        End Function

    End Class

End Namespace
