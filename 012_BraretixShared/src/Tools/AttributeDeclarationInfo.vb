Imports System.Collections.ObjectModel
Imports System.Reflection

Namespace Tools
    ''' <summary>
    ''' Provides a repository of a given type's attribute declartaion information.
    ''' </summary>
    Public NotInheritable Class AttributeTools
        ''' <summary>
        ''' The constructor is private because only shared members are provided.
        ''' </summary>
        Private Sub New()

        End Sub

        ''' <summary>
        ''' Gets the <see cref="AttributeDeclarationInfoCollection"/> containing the <see cref="AttributeDeclarationInfo"/> describing the attributes declared on a Type.
        ''' </summary>
        ''' <param name="type">The Type whose attribute declarations are to be retrieved.</param>
        ''' <param name="attributeType">The type of the attributes to be retrieved.</param>
        ''' <param name="inherited">When True, the resulting <see cref="AttributeDeclarationInfoCollection"/> also includes the attribute declarations in all the base classes.</param>
        ''' <returns>The <see cref="AttributeDeclarationInfoCollection"/> describing the Type's attribute declarations.</returns>
        Public Shared Function GetAttributeDeclarationInfo(ByVal type As Type, ByVal attributeType As Type, ByVal inherited As Boolean) As AttributeDeclarationInfoCollection
            If type Is Nothing Then
                Throw New ArgumentNullException("type", $"{"type"} argument cannot be null.")
            End If

            If attributeType Is Nothing Then
                Throw New ArgumentNullException("attributeType", $"{"attributeType"} argument cannot be null.")
            End If

            Dim infos As New AttributeDeclarationInfoCollection()
            ' Only the attributes declared directly on this type are read (inherit False).
            ' Base-type declarations come from the recursion, so no attribute appears twice.
            Dim attributes = type.GetCustomAttributes(attributeType, False).Cast(Of [Attribute])().ToList()

            ' A type with no matching attributes adds no entry. The collection can therefore skip
            ' levels or be empty.
            If Not attributes.Count = 0 Then
                infos.Add(New AttributeDeclarationInfo(type, attributes))
            End If

            If inherited Then
                If Not type.BaseType Is Nothing Then
                    ' The result lists the given type first, then base types from nearest to
                    ' Object. Recursion depth equals inheritance depth.
                    infos.AddRange(GetAttributeDeclarationInfo(type.BaseType, attributeType, True))
                End If
            End If

            Return infos
        End Function
    End Class

    ''' <summary>
    ''' Holds the declared attributes on a single Type.
    ''' </summary>
    Public Class AttributeDeclarationInfo
        Private m_Type As Type
        ''' <summary>
        ''' The list is exposed as a mutable List. The single-argument constructor leaves it empty.
        ''' </summary>
        Private m_Attributes As New List(Of [Attribute])

        ''' <summary>
        ''' The Type into which the attributes are declared.
        ''' </summary>
        Public ReadOnly Property Type() As Type
            Get
                Return Me.m_Type
            End Get
        End Property

        ''' <summary>
        ''' The declared attributes.
        ''' </summary>
        Public ReadOnly Property Attributes() As List(Of Attribute)
            Get
                Return Me.m_Attributes
            End Get
        End Property

        ''' <summary>
        ''' Constructs an <see cref="AttributeDeclarationInfo"/> associated with a Type.
        ''' </summary>
        ''' <param name="type">The Type whose attributes are represented.</param>
        Public Sub New(ByVal type As Type)
            m_Type = type
        End Sub

        ''' <summary>
        ''' Constructs an <see cref="AttributeDeclarationInfo"/> associated with a Type.
        ''' </summary>
        ''' <param name="type">The Type whose attributes are represented.</param>
        ''' <param name="attributes">The attributes associated with the Type.</param>
        Public Sub New(ByVal type As Type, ByVal attributes As IEnumerable(Of [Attribute]))
            m_Type = type
            ' The attributes are copied into this object's own list, so later changes to the
            ' source sequence are not seen here. A Nothing sequence throws ArgumentNullException.
            m_Attributes.AddRange(attributes)
        End Sub
    End Class

    ''' <summary>
    ''' Repository acting as a collection of <see cref="AttributeDeclarationInfo"/>.
    ''' </summary>
    Public Class AttributeDeclarationInfoCollection
        Inherits List(Of AttributeDeclarationInfo)

    End Class
End Namespace
