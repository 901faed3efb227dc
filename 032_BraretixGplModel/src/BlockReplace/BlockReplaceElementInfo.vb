Imports System.Drawing
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Shared.Runtime
Namespace BlockReplace
    ''' <summary>
    ''' This object stores the data of an element
    ''' </summary>
    Public Class BlockReplaceElementInfo
        ''' <summary>
        ''' Set from BaseInstance. Setting BaseInstance to Nothing leaves the previous value in
        ''' place.
        ''' </summary>
        Private m_Name As String

        Private m_Bounds As Rectangle

        Private m_Type As Type

        Private m_BaseInstance As IGraphicalObject

        Private m_Image As Image

        ''' <summary>
        ''' Gets or sets the name of the element
        ''' </summary>
        ''' <returns></returns>
        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the bounds
        ''' </summary>
        ''' <returns></returns>
        Public Property Bounds As Rectangle
            Get
                Return m_Bounds
            End Get
            Set(value As Rectangle)
                m_Bounds = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the type of an element
        ''' </summary>
        ''' <returns></returns>
        Public Property Type As Type
            Get
                Return m_Type
            End Get
            Set(value As Type)
                m_Type = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the base instance
        ''' </summary>
        ''' <returns></returns>
        Public Property BaseInstance As IGraphicalObject
            Get
                Return m_BaseInstance
            End Get
            Set(value As IGraphicalObject)
                ' Name, Bounds and Type are overwritten from the new instance. If value is
                ' Nothing, all of them and Image keep their previous values.
                m_BaseInstance = value
                If m_BaseInstance IsNot Nothing Then
                    Name = value.Name
                    Bounds = value.Bounds
                    Type = value.GetType()
                    ' Image is only refreshed for a Shape. For other types, any earlier image
                    ' stays.
                    If TypeOf m_BaseInstance Is Shape Then
                        m_Image = CType(m_BaseInstance, Shape).GetImage()
                        ' m_Image is filled from GetImage before it is passed to the customizable
                        ' function, so the call sees the shape's own image.
                        CustomizablePropertyManager.TryInvokeFunction(GetType(Shape), "GetConvertedImage", m_Image, m_BaseInstance, m_Image)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the image
        ''' </summary>
        ''' <returns></returns>
        Public Property Image As Image
            Get
                Return m_Image
            End Get
            Set(value As Image)
                m_Image = value
            End Set
        End Property

        ''' <summary>
        ''' Creates a new instance based on the given instance
        ''' </summary>
        ''' <param name="value"></param>
        Public Sub New(value As IGraphicalObject)
            ' Assigning through the property derives Name, Bounds, Type and Image from the
            ' instance.
            BaseInstance = value
        End Sub

        ''' <summary>
        ''' Create a new instance based on the given typename
        ''' </summary>
        ''' <param name="typeName"></param>
        Public Sub New(typeName As String)
            ' The type must resolve by name and have a public parameterless constructor. An
            ' unresolved name gives Nothing and makes CreateInstance throw. A type that is not an
            ' IGraphicalObject fails the cast.
            BaseInstance = CType(Activator.CreateInstance(System.Type.GetType(typeName)), IGraphicalObject)
        End Sub

        ''' <summary>
        ''' Creates a new object from the current one
        ''' </summary>
        ''' <returns></returns>
        Public Function Clone() As BlockReplaceElementInfo
            ' Builds a fresh default instance of the same Type rather than copying BaseInstance.
            ' Image and Bounds are then copied over the values the new instance produced, but Name
            ' comes from the new instance.
            Return New BlockReplaceElementInfo(CType(Activator.CreateInstance(Type), IGraphicalObject)) With {.Image = Image, .Bounds = Bounds}
        End Function
    End Class

End Namespace
