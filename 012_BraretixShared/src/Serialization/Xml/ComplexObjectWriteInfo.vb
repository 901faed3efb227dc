Imports System.Runtime.Serialization
Imports System.Xml

Namespace Serialization.Xml

    ''' <summary>
    ''' Writer for values made of named fields, filled by Build from the object's SerializationInfo.
    ''' </summary>
    Public MustInherit Class ComplexObjectWriteInfo
        Inherits ObjectWriteInfo
        Implements IObjectWriteInfoBuilder

#Region "Properties"

        ''' <summary>
        ''' List of serializable fields of the object.
        ''' </summary>
        Protected Property Fields As Dictionary(Of String, ObjectWriteInfo) = New Dictionary(Of String, ObjectWriteInfo)

#End Region

        ''' <summary>
        ''' Initialize a new instance of type <see cref="ComplexObjectWriteInfo"/>.
        ''' </summary>
        ''' <param name="entry"> Contains information about entry. </param>
        Public Sub New(entry As SerializationEntry)
            MyBase.New(entry)
        End Sub

        ''' <summary>
        '''     Creates a new instance of type <see cref="ComplexObjectWriteInfo" />.
        ''' </summary>
        ''' <param name="name"> Name of the entry. </param>
        ''' <param name="type"> Type of the value. </param>
        ''' <param name="value"> Value of the object. </param>
        Public Sub New(name As String, type As Type, value As Object)
            MyBase.New(name, type, value)
        End Sub

        ''' <summary>
        ''' Helper method that builds a list of the serializable fields of the object to save.
        ''' </summary>
        ''' <param name="writer"></param>
        Public Overridable Sub Build(writer As ObjectWriter) Implements IObjectWriteInfoBuilder.Build
            ' Fails on types without the Serializable flag instead of writing them partly.
            If Not Me.ObjectType.IsSerializable Then
                ' Handle the serializable object only. 
                ' It wouldn't happen because we already checked that !
                Throw New SerializationException(Me.ObjectType.FullName & " is not marked as serializable")
            End If

            Dim objWrite As ObjectWriteInfo
            Dim objData As SerializationInfo = XmlSerializationTools.CreateSerializationInfoToWrite(Value, writer)
            Dim info As SerializationEntry
            For Each info In objData
                'get the object to write;
                objWrite = ObjectWriteInfoFactory.CreateObjectWriteInfo(info, writer)
                ' Keys are the SerializationInfo entry names. SerializationInfo rejects duplicate
                ' names, so Add does not meet a repeated key here.
                Fields.Add(info.Name, objWrite)
            Next
        End Sub

        Protected Sub WriteChildren(writer As ObjectWriter, currentNode As XmlElement)
            For Each kvp In Fields
                ' Class writers are shared by every field that references the same instance. Name
                ' is reset from this field's key so the node gets this field's name, not one left
                ' by another reference.
                kvp.Value.Name = XmlConvert.EncodeLocalName(kvp.Key)
                kvp.Value.Write(writer, currentNode, Nothing)
            Next
        End Sub
    End Class
End Namespace
