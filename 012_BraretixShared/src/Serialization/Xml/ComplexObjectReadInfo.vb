Imports System.Runtime.Serialization
Imports System.Xml

Namespace Serialization.Xml
    ''' <summary>
    ''' A node whose child elements are the members of an object. The instance is created
    ''' uninitialized on first use and filled once, from a SerializationInfo of its members.
    ''' </summary>
    Public MustInherit Class ComplexObjectReadInfo
        Inherits ObjectReadInfo

        Private m_Object As Object
        Private m_IsRead As Boolean

        Public ReadOnly Property Children As New Dictionary(Of String, ObjectReadInfo)

        Protected ReadOnly Property InternalObject As Object
            Get
                If m_Object Is Nothing Then m_Object = FormatterServices.GetUninitializedObject(Me.Type)
                Return m_Object
            End Get
        End Property

        ''' <summary>
        ''' The instance, created but maybe not yet filled.
        ''' </summary>
        Public ReadOnly Property Instance As Object
            Get
                Return InternalObject
            End Get
        End Property

        Protected Sub New(ByVal reader As ObjectReader, ByVal node As XmlElement)
            MyBase.New(reader, node)
            For Each child As XmlNode In node.ChildNodes
                If TypeOf child Is XmlElement Then
                    Children(XmlConvert.DecodeName(child.Name)) = ObjectReadInfoFactory.CreateObjectReadInfo(reader, DirectCast(child, XmlElement))
                End If
            Next
        End Sub

        Public Overrides Function Read(ByVal reader As ObjectReader) As Object
            If Not m_IsRead Then
                m_IsRead = True
                ReadFromSerializationInfo(reader, XmlSerializationTools.CreateSerializationInfoToRead(Me, reader))
            End If
            Return InternalObject
        End Function

        Protected MustOverride Sub ReadFromSerializationInfo(ByVal reader As ObjectReader, ByVal info As SerializationInfo)

    End Class

    ''' <summary>
    ''' A structure value; ISerializable structures get their serialization constructor called.
    ''' </summary>
    Public Class StructObjectReadInfo
        Inherits ComplexObjectReadInfo

        Public Sub New(ByVal reader As ObjectReader, ByVal node As XmlElement, ByVal context As ArrayContext)
            MyBase.New(reader, node)
            If m_Type Is Nothing AndAlso context IsNot Nothing Then m_Type = context.ArrayType
        End Sub

        Protected Overrides Sub ReadFromSerializationInfo(ByVal reader As ObjectReader, ByVal info As SerializationInfo)
            ' Typed ValueType, not Object, so Visual Basic passes the box itself instead of a copy of it.
            Dim boxed As ValueType = CType(InternalObject, ValueType)
            If TypeOf boxed Is ISerializable Then
                Dim ctor As Reflection.ConstructorInfo = Me.Type.GetConstructor(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic, Nothing, {GetType(SerializationInfo), GetType(StreamingContext)}, Nothing)
                ctor.Invoke(boxed, New Object() {info, reader.Context})
            Else
                SerializableObject.DeserializeObject(boxed, info)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Picks the reader of a node from its attributes: ref, t (Array, Enum, Struct), as (bytes),
    ''' none at all on an empty element (null), else a simple value.
    ''' </summary>
    Public NotInheritable Class ObjectReadInfoFactory

        Private Sub New()
        End Sub

        Public Shared Function CreateObjectReadInfo(ByVal referenceId As Long) As ObjectReadInfo
            Return New ReferenceObjectReadInfo(referenceId)
        End Function

        Public Shared Function CreateObjectReadInfo(ByVal reader As ObjectReader, ByVal node As XmlElement) As ObjectReadInfo
            Return CreateObjectReadInfo(reader, node, Nothing)
        End Function

        Public Shared Function CreateObjectReadInfo(ByVal reader As ObjectReader, ByVal node As XmlElement, ByVal context As ArrayContext) As ObjectReadInfo
            If node.HasAttribute("ref") Then Return New ReferenceObjectReadInfo(CLng(node.GetAttribute("ref")))

            Select Case node.GetAttribute("t")
                Case "Array" : Return New ArrayObjectReadInfo(reader, node)
                Case "Enum" : Return New EnumObjectReadInfo(reader, node)
                Case "Struct" : Return New StructObjectReadInfo(reader, node, context)
            End Select

            If node.HasAttribute("as") Then Return New StreamObjectReadInfo(reader, node)
            If node.IsEmpty AndAlso node.Attributes.Count = 0 Then Return New NullReferenceObjectReadInfo()

            ' Items of a typed structure array carry no type attributes, only their members.
            If context IsNot Nothing AndAlso context.IsArrayTyped AndAlso XmlSerializationTools.IsStructure(context.ArrayType) AndAlso Not context.ArrayType.IsEnum AndAlso Not XmlSerializationTools.IsTypeSimple(context.ArrayType) Then
                Return New StructObjectReadInfo(reader, node, context)
            End If

            Return New PrimitiveObjectReadInfo(reader, node, context)
        End Function

    End Class
End Namespace
