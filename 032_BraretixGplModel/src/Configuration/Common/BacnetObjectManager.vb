' Keeps two per-instance lists of BACnet object types, one for local objects and one for remote
' objects, filled by register and unregister calls that ignore duplicates and absent entries. The
' shared helpers take an optional manager and fall back to every value of ObjectType when it is
' Nothing, so a missing manager means no filtering. Name and standard-type lookups then test
' membership in whichever list applies.
Imports Braretix.Network.Data.Bacnet

Namespace Configuration.Common
Public Class BacnetObjectManager
    ''' <summary>
    ''' Built on first read from every declared ObjectType value, then reused and never cleared.
    ''' </summary>
    Private Shared _AllObjectTypes As List(Of ObjectType)

    Public Shared ReadOnly Property AllObjectTypes As IReadOnlyCollection(Of ObjectType)
        Get
            If _AllObjectTypes Is Nothing Then
                _AllObjectTypes = New List(Of ObjectType)(CType([Enum].GetValues(GetType(ObjectType)), IEnumerable(Of ObjectType)))
            End If
            Return _AllObjectTypes
        End Get
    End Property

    ''' <summary>
    ''' Insertion order is kept, and the Contains checks in the register methods keep each type in a
    ''' list at most once.
    ''' </summary>
    Private m_SupportedObjectTypes As New List(Of ObjectType)
    Private m_SupportedRemoteObjectTypes As New List(Of ObjectType)

    Public ReadOnly Property SupportedObjectTypes As IReadOnlyCollection(Of ObjectType)
        Get
            Return m_SupportedObjectTypes
        End Get
    End Property

    Public ReadOnly Property SupportedRemoteObjectTypes As IReadOnlyCollection(Of ObjectType)
        Get
            Return m_SupportedRemoteObjectTypes
        End Get
    End Property

    Public Sub RegisterObjectType(objectType As ObjectType)
        If m_SupportedObjectTypes.Contains(objectType) = False Then
            m_SupportedObjectTypes.Add(objectType)
        End If
    End Sub

    Public Sub UnregisterObjectType(objectType As ObjectType)
        If m_SupportedObjectTypes.Contains(objectType) Then
            m_SupportedObjectTypes.Remove(objectType)
        End If
    End Sub

    Public Sub RegisterRemoteObjectType(objectType As ObjectType)
        If m_SupportedRemoteObjectTypes.Contains(objectType) = False Then
            m_SupportedRemoteObjectTypes.Add(objectType)
        End If
    End Sub

    Public Sub UnregisterRemoteObjectType(objectType As ObjectType)
        If m_SupportedRemoteObjectTypes.Contains(objectType) Then
            m_SupportedRemoteObjectTypes.Remove(objectType)
        End If
    End Sub

    ''' <summary>
    ''' Returns the manager's own list rather than a copy, so later register or unregister calls
    ''' show through to callers holding the result.
    ''' </summary>
    Public Shared Function GetSupportedObjectTypes(objectManager As BacnetObjectManager) As IReadOnlyCollection(Of ObjectType)
        If objectManager Is Nothing Then
            Return AllObjectTypes
        Else
            Return objectManager.SupportedObjectTypes
        End If
    End Function

    Public Shared Function GetSupportedRemoteObjectTypes(objectManager As BacnetObjectManager) As IReadOnlyCollection(Of ObjectType)
        If objectManager Is Nothing Then
            Return AllObjectTypes
        Else
            Return objectManager.SupportedRemoteObjectTypes
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing when the identifier's type is not in the applicable list, so callers must
    ''' handle a missing Type.
    ''' </summary>
    Public Shared Function GetAssociatedStandardObjectType(objectManager As BacnetObjectManager, objIdentifier As ObjectIdentifier) As Type
        If GetSupportedObjectTypes(objectManager).Contains(objIdentifier.ObjectType) Then
            Return objIdentifier.GetAssociatedStandardObjectType()
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function IsValidRemoteObjectType(objectManager As BacnetObjectManager, objectType As ObjectType) As Boolean
        Return GetSupportedRemoteObjectTypes(objectManager).Contains(objectType)
    End Function

    ''' <summary>
    ''' Supported types give the enum member name; any other type with value 8 yields "8" instead of
    ''' its member name.
    ''' </summary>
    Public Shared Function GetObjectTypeName(objectManager As BacnetObjectManager, objectType As ObjectType) As String
        If GetSupportedObjectTypes(objectManager).Contains(objectType) Then
            Return objectType.ToString()
        Else
            Return CInt(objectType).ToString()
        End If
    End Function

End Class
End Namespace
