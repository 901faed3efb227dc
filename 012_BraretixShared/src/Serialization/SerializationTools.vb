Imports System.Reflection
Imports System.Runtime.Serialization

Namespace Serialization

  ''' <summary>Provides various methods to help serializing objects.
  ''' <para>For now, only works with <see cref="Formatters.Binary"/> serialization.</para>
  ''' </summary> 
  Public NotInheritable Class SerializationTools

    Private Shared _GetElementNoThrowMethod As MethodInfo = GetType(System.Runtime.Serialization.SerializationInfo).GetMethod("GetElementNoThrow", BindingFlags.NonPublic Or BindingFlags.Instance)

    Private Sub New()

    End Sub

    ''' <summary>Determines if a <see cref="SerializationInfo"/> contains a value for a given element name.
    ''' <para>In this version, check is not case sensitive.</para></summary>
    ''' <param name="info">Serialized info to check for specified element.</param>
    ''' <param name="name">element name to check existence of.</param>
    ''' <returns>Returns True if a value has been set for the given element name, returns False otherwise.</returns>
    Public Shared Function SerializationInfoContainsElementName(ByVal info As SerializationInfo, ByVal name As String) As Boolean
      Dim value As Object = Nothing

      Return SerializationTools.TryGetElementInSerializationInfo(info, name, value, Nothing)
    End Function

    ''' <summary>Tries to retrieve the value for a given element name from a <see cref="SerializationInfo"/>, the same way it is done in regular Deserialization.
    ''' <para>In this version, check is not case sensitive.</para></summary>
    ''' <param name="info">Serialized info to search in.</param>
    ''' <param name="name">element name to retrieve value of.</param>
    ''' <param name="value">[out] Returns the value of the specified element if found, returns Nothing otherwise.</param>
    ''' <returns>Returns True if a value has been set for the given element name, returns False otherwise.</returns>
    Public Shared Function TryGetElementInSerializationInfo(ByVal info As SerializationInfo, ByVal name As String, ByRef value As Object) As Boolean
      Return SerializationTools.TryGetElementInSerializationInfo(info, name, value, Nothing)
    End Function

    ''' <summary>Tries to retrieve the value for a given element name from a <see cref="SerializationInfo"/>, the same way it is done in regular Deserialization.
    ''' <para>If element does not exists, will return the default value.</para>
    ''' <para>In this version, check is not case sensitive.</para></summary>
    ''' <param name="info">Serialized info to search in.</param>
    ''' <param name="name">element name to retrieve value of.</param>
    ''' <param name="value">[out] Returns the value of the specified element if found, returns default value otherwise.</param>
    ''' <returns>Returns True if a value has been set for the given element name, returns False otherwise.</returns>
    Public Shared Function TryGetElementInSerializationInfo(ByVal info As SerializationInfo, ByVal name As String, ByRef value As Object, ByVal defaultValue As Object) As Boolean
      If SerializationTools._GetElementNoThrowMethod IsNot Nothing Then
        value = SerializationTools._GetElementNoThrowMethod.Invoke(info, New Object() {name, Nothing})
        If value Is Nothing Then
          value = defaultValue
          Return False
        Else
          Return True
        End If
      Else
        Dim em As SerializationInfoEnumerator = info.GetEnumerator()

        Do While em.MoveNext()
          Dim entry As SerializationEntry = em.Current

          If String.Equals(entry.Name, name, StringComparison.InvariantCultureIgnoreCase) Then
            value = entry.Value
            Return True
          End If
        Loop

        value = defaultValue
        Return False
      End If
    End Function

  End Class

End Namespace
