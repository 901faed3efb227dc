Imports System.Runtime.Serialization
Imports System.Reflection
Imports Braretix.Shared.Serialization
Imports Braretix.Shared.Tools
Namespace Serialization.Xml
''' <summary>
''' The serialization tool represents a collection of functions used to facilitate the 
''' extraction and interpretation of the serialization data manipulated via the <see cref="IFormatter"/>
''' interface.
''' </summary>
Public NotInheritable Class XmlSerializationTools
    Private Sub New()
        'Objective of this type is to only provide stateless behavior to serialization-driven method.
        'No need to instanciate or derive.
    End Sub
    ''' <summary>
    ''' Determines if the specified type is a primitive type or one of the simple built-in types
    ''' (<see cref="String"/>, <see cref="DateTime"/>, <see cref="TimeSpan"/>, <see cref="Decimal"/>, <see cref="Guid"/>).
    ''' </summary>
    ''' <param name="type">The <see cref="System.Type"/> to test.</param>
    Public Shared Function IsTypeSimple(ByVal type As Type) As Boolean
        Return type.IsPrimitive OrElse
            type = GetType(String) OrElse
            type = GetType(DateTime) OrElse
            type = GetType(TimeSpan) OrElse
            type = GetType(Decimal) OrElse
            type = GetType(Guid)
    End Function
    ''' <summary>
    ''' Determines if the specified type can be considered as a complex type with properties.
    ''' </summary>
    Public Shared Function IsStructure(ByVal type As Type) As Boolean
        Return Not type.IsPrimitive And type.IsValueType
    End Function
    Public Shared Function ExtractTypeName(ByVal type As Type) As String
        Dim typeName As String = type.FullName.Replace(type.Namespace + ".", String.Empty)
        Dim bracketIndex As Integer = typeName.IndexOf("[")
        If bracketIndex >= 0 Then
            typeName = typeName.Remove(bracketIndex)
        End If
        Return typeName
    End Function

    Public Shared Function CreateSerializationInfoToWrite(ByVal obj As Object, ByVal writer As ObjectWriter) As System.Runtime.Serialization.SerializationInfo
        Dim serializationInfo As New SerializationInfo(obj.GetType(), writer.Converter)
        If TypeOf obj Is ISerializable Then
            DirectCast(obj, ISerializable).GetObjectData(serializationInfo, writer.Context)
        Else
            Dim members() As MemberInfo = FormatterServices.GetSerializableMembers(obj.GetType(), writer.Context)
            Dim data() As Object = FormatterServices.GetObjectData(obj, members)
            For k = 0 To members.Length - 1
                Dim outerable As OuterableAttribute = DirectCast(Attribute.GetCustomAttribute(members(k), GetType(OuterableAttribute)), OuterableAttribute)
                If outerable IsNot Nothing AndAlso outerable.Enable Then
                    serializationInfo.AddValue(members(k).Name, New OuterableObject(outerable.EntryName, data(k)))
                Else
                    serializationInfo.AddValue(members(k).Name, data(k))
                End If

            Next
        End If
        Return serializationInfo
    End Function

    Public Shared Function CreateSerializationInfoToRead(ByVal complex As ComplexObjectReadInfo, ByVal reader As ObjectReader) As System.Runtime.Serialization.SerializationInfo
        Dim serializationInfo As New SerializationInfo(complex.Type, reader.Converter)
        For Each child In complex.Children
            serializationInfo.AddValue(child.Key, child.Value.Read(reader))
        Next
        Return serializationInfo
    End Function

    ''' <summary>
    ''' Finds the specified entry in the specified <paramref name="entries"/> and returns it.
    ''' </summary>
    ''' 
    ''' <param name="entryName">The name of the zip entry to find.</param><param name="entries">The entries to look for</param><exception cref="ICSharpCode.SharpZipLib.Zip.ZipException">The <paramref name="entryName"/> was not found.</exception>
    Public Overloads Shared Function FindOuterEntry(ByVal entryName As String, ByVal entries As List(Of ZipEntry)) As ZipEntry
        Dim entry As ZipEntry = entries.Find(Function(x) String.Compare(x.Name, entryName, True) = 0)
        If entry Is Nothing Then
            Throw New ICSharpCode.SharpZipLib.Zip.ZipException("Could not find entry '" + entryName + "'")
        End If
        Return entry
    End Function
    ''' <summary>
    ''' Test the existance of the specified entry in the entries collection.
    ''' </summary>
    ''' <param name="entryName">The name of the zip entry to find.</param>
    ''' <param name="entries">The container of entries.</param>
    Public Overloads Shared Function ExistsOuterEntry(ByVal entryName As String, ByVal entries As List(Of ZipEntry)) As Boolean
        Return entries.Find(Function(x) String.Compare(x.Name, entryName, True) = 0) IsNot Nothing
    End Function
End Class
End Namespace
