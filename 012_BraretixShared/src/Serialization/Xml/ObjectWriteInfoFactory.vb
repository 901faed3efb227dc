' Picks the ObjectWriteInfo subclass that will write a value to XML, by testing for null, simple
' type, array, enum, structure, wrapped outer data and class instance. Class instances are shared
' through the writer's ClassObjects table, keyed by their ObjectIDGenerator id, so an object
' reached twice gives one entry whose ReferencedCount is raised. Any result that is an
' IObjectWriteInfoBuilder is built at once. Building calls back into this factory for each field,
' which walks the object graph depth first.
Imports System.Runtime.Serialization

Namespace Serialization.Xml

    Public Class ObjectWriteInfoFactory

        ''' <summary>
        ''' A non-null value is written with its runtime type, so a derived instance held in a
        ''' base-typed field keeps its real type; a null keeps the declared type.
        ''' </summary>
        Public Shared Function CreateObjectWriteInfo(entry As SerializationEntry, writer As ObjectWriter) As ObjectWriteInfo
            If entry.Value Is Nothing Then
                Return CreateObjectWriteInfo(entry.Name, entry.ObjectType, entry.Value, writer)
            End If
            Return CreateObjectWriteInfo(entry.Name, entry.Value.GetType(), entry.Value, writer)
        End Function

        Public Shared Function CreateObjectWriteInfo(objName As String, objType As Type, obj As Object, writer As ObjectWriter) As ObjectWriteInfo
            Dim ret As ObjectWriteInfo
            ' Only the class branch can change this, when GetId reports an instance it has already
            ' seen; every other branch leaves it True and is built each time it is created.
            Dim writeExtent As Boolean = True

            ' Test new object type
            Select Case True

                ' The first true case wins, so null is tested before any member of objType is
                ' used, and an enum reaches its own branch before the structure test.
                Case (obj Is Nothing)
                    'create a Null reference
                    ret = New NullReferenceObjectWriteInfo(objName, objType, obj)
                Case XmlSerializationTools.IsTypeSimple(objType)
                    'create an object that will write the type and values
                    ret = New PrimitiveObjectWriteInfo(objName, objType, obj)
                Case objType.IsArray
                    'create the array start and end tags
                    Dim elementType As Type = objType.GetElementType
                    Dim arr As New ArrayObjectWriteInfo(objName, objType, obj, elementType)
                    ret = arr
                Case objType.IsEnum
                    ret = New EnumObjectWriteInfo(objName, objType, obj)
                Case XmlSerializationTools.IsStructure(objType)
                    'write the structure type
                    ret = New StructObjectWriteInfo(objName, objType, obj)
                Case objType.Equals(GetType(OuterableObject))
                    Dim oo = DirectCast(obj, OuterableObject)
                    'This is an outer data
                    objType = If(oo.OuterValue Is Nothing, GetType(Object), oo.OuterValue.GetType())
                    ' A byte array becomes a stream entry. Any other payload goes through the
                    ' normal rules again, so a null payload comes back as a null reference, which
                    ' the check below leaves without outer flags.
                    If objType Is GetType(Byte()) Then
                        ret = New StreamObjectWriteInfo(objName, objType, oo.OuterValue)
                    Else
                        ret = CreateObjectWriteInfo(objName, objType, oo.OuterValue, writer)
                    End If
                    If Not TypeOf ret Is NullReferenceObjectWriteInfo Then
                        ' Throws InvalidCastException if the recursive result is not an
                        ' ObjectWriteInfoOuterable.
                        Dim ooNode As ObjectWriteInfoOuterable = DirectCast(ret, ObjectWriteInfoOuterable)
                        ooNode.IsOuterable = True
                        ooNode.OuterEntryName = Tools.ZipCompressionTools.CleanName(oo.OuterEntryName)
                    End If
                Case Else
                    ' GetId returns the same id for the same instance and sets writeExtent to
                    ' False after its first call. Registering the object before Build runs lets a
                    ' cycle back to it find the existing entry instead of recursing.
                    Dim id As Long = writer.IdGenerator.GetId(obj, writeExtent)
                    'create the class referenced by the id
                    If writeExtent Then
                        Dim classInfo As New ClassObjectWriteInfo(objName, objType, obj, id)
                        writer.ClassObjects.Add(CStr(id), classInfo)
                    End If

                    'return the class
                    Dim classObj As ClassObjectWriteInfo = writer.ClassObjects(CStr(id))
                    ' Counts every place that refers to the instance, including the first.
                    classObj.ReferencedCount += 1
                    ret = writer.ClassObjects(CStr(id))
            End Select
            'fulfill derived classes
            If TypeOf ret Is IObjectWriteInfoBuilder Then
                If writeExtent Then
                    DirectCast(ret, IObjectWriteInfoBuilder).Build(writer)
                End If
            End If
            Return ret
        End Function
    End Class
End Namespace
