' Holds a fixed number of same-typed elements built by reflection. Each element gets this array as
' its owner, the name "Element" followed by its index, and the extra constructor arguments that
' all elements share. One more instance, named "Empty", is kept apart from the elements. Binary
' form, saving and change tracking come from the base structure property working over the
' elements.
Namespace Configuration

    Public Class ArrayProperty(Of T As ResourceProperty)
        Inherits StructureProperty

        #Region "Private members"

        ''' <summary>
        ''' Built last by the constructor, with the name "Empty". It is never added to Elements, so
        ''' it adds nothing to the binary size or to the stream.
        ''' </summary>
        Private m_EmptyElement As T

        Private m_ElementType As Type
        Private m_ElementConstructorParameters() As Object

        #End Region

        #Region "Protected properties"

        Protected ReadOnly Property EmptyElement() As T
            Get
                Return Me.m_EmptyElement
            End Get
        End Property

        #End Region

        #Region "Constructors"

        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal elementCount As Integer, ByVal ParamArray elementConstructorParameters() As Object)
            Me.New(owner, name, GetType(T), elementCount, elementConstructorParameters)
        End Sub

        Public Sub New(ByVal owner As Object, ByVal name As String, ByVal elementType As Type, ByVal elementCount As Integer, ByVal ParamArray elementConstructorParameters() As Object)
            MyBase.New(owner, name)

            Me.m_ElementType = elementType
            ' Kept so that CreateEmptyElement can rebuild the same argument list later. For
            ' example, with T a StringProperty and the single extra argument 8, each element is
            ' made as New StringProperty(Me, "Element0", 8).
            Me.m_ElementConstructorParameters = elementConstructorParameters

            For i As Integer = 0 To elementCount - 1
                Me.AddNewElement(CType(Me.CreateEmptyElement("Element" & i), ResourceProperty))
            Next

            Me.m_EmptyElement = Me.CreateEmptyElement()
        End Sub

        #End Region

        #Region "Public methods"

        ''' <summary>
        ''' The element at the given index.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return CType(Me.Elements(index), T)
            End Get
        End Property

        Public Function CreateEmptyElement() As T
            Return Me.CreateEmptyElement("Empty")
        End Function

        Public Function CreateEmptyElement(ByVal name As String) As T

            ' The first two slots hold the owner and the name, and the stored extra arguments
            ' follow them.
            Dim constructorParameters(0 To Me.m_ElementConstructorParameters.Length + 2 - 1) As Object
            constructorParameters(0) = Me
            constructorParameters(1) = name
            Array.Copy(Me.m_ElementConstructorParameters, 0, constructorParameters, 2, m_ElementConstructorParameters.Length)

            Return CType(Activator.CreateInstance(m_ElementType, constructorParameters), T)
        End Function

        #End Region

    End Class

End Namespace
