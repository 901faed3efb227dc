Namespace Properties

    ''' <summary>
    ''' Represent a group of properties.
    ''' </summary>
    ''' <remarks>
    ''' Properties of a <see cref="IObjectPropertyContainer"></see> can be organized in groups. The PropertyGroups defines the group in which the properties are structured.
    ''' </remarks>
    Public Class PropertyGroup

        ''' <summary>
        ''' The name of the PropertyGroups.
        ''' </summary>
        Private m_Name As String
        ''' <summary>
        ''' The name of the PropertyGroups.
        ''' </summary>
        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                m_Name = value
            End Set
        End Property

        ''' <summary>
        ''' The collection of the properties in the groups.
        ''' </summary>
        Private m_Properties As List(Of ObjectProperty)
        ''' <summary>
        ''' The list containing the properties in the groups.
        ''' </summary>
        Public ReadOnly Property Properties() As List(Of ObjectProperty)
            Get
                ' Created on first access, so Properties never returns Nothing and a group built
                ' with only a name starts empty.
                If m_Properties Is Nothing Then
                    m_Properties = New List(Of ObjectProperty)
                End If
                Return m_Properties
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the class from a name.
        ''' </summary>
        ''' <param name="name">
        ''' The name to use for the new PropertyGroup.
        ''' </param>
        Public Sub New(ByVal name As String)
            m_Name = name
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the class from a name and list of <see cref="ObjectProperty"></see>.
        ''' </summary>
        ''' <param name="name">
        ''' The name to use for the new PropertyGroup.
        ''' </param>
        Public Sub New(ByVal name As String, ByVal ParamArray properties() As ObjectProperty)
            m_Name = name
            ' Passing an explicit Nothing for properties makes AddRange throw
            ' ArgumentNullException.
            Me.Properties.AddRange(properties)
        End Sub

        ''' <summary>
        ''' Add an attribute to all the properties of the group.
        ''' </summary>
        ''' <param name="attribute">
        ''' The attribute to add.
        ''' </param>
        Public Sub AddAttribute(ByVal attribute As Attribute)
            ' Applies only to the current members; properties added to the group later do not
            ' receive the attribute.
            Me.Properties.ForEach(Sub(prop) prop.AddAttribute(attribute))
        End Sub

    End Class


    ''' <summary>
    ''' Represents a list of <see cref="PropertyGroup">PropertyGroup</see> items.
    ''' </summary>
    Public Class PropertyGroupCollection
        Inherits List(Of PropertyGroup)


        ''' <summary>
        ''' Gets the item associated with the specified name from the collection
        ''' (Case insensitive).
        ''' </summary>
        ''' <param name="name">
        ''' A string that represents the name (Case insensitive) of the PropertyGroup to retrieve.
        ''' </param>
        ''' <value>
        ''' The <see cref="PropertyGroup">PropertyGroup</see> to find or the default value of <see cref="PropertyGroup">PropertyGroup</see>  if an element with the specified name does not exist in
        ''' the collection.
        ''' </value>
        ''' <returns>
        ''' The item with the specified key from the collection.
        ''' </returns>
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As PropertyGroup
            Get
                For Each grp As PropertyGroup In Me
                    ' Matching is case-insensitive and the first group with a matching name wins.
                    ' Nothing is returned when no group matches.
                    If String.Equals(name, grp.Name, StringComparison.InvariantCultureIgnoreCase) Then
                        Return grp
                    End If
                Next
                Return Nothing
            End Get
        End Property

    End Class

End Namespace
