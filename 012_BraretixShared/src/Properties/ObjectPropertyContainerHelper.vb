Namespace Properties

    ''' <summary>
    ''' Provide helper methods to handle <see cref="IObjectPropertyContainer"></see> and derived objects.
    ''' </summary>
    Public Class ObjectPropertyContainerHelper


        ''' <summary>
        ''' Creates a list of <see cref="PropertyGroup"></see> from the <see cref="IObjectPropertyContainer.Properties"></see> of a container.
        ''' </summary>
        ''' <param name="container">
        ''' The container for which to build the list of PropertyGroup.
        ''' </param>
        ''' <returns>
        ''' A <see cref="PropertyGroupCollection"></see> containing all the PropertyGroup built.
        ''' </returns>
        ''' <remarks>
        ''' The groups are built from the <see cref="ObjectProperty"></see> that implement the <see cref="System.ComponentModel.CategoryAttribute"></see> attribute. If multpile properties share the same category, they are added to the same <see cref="PropertyGroup"></see>.
        ''' The group without a name is placed first.
        ''' </remarks>
        Public Shared Function GetPropertyGroups(ByVal container As IObjectPropertyContainer) As PropertyGroupCollection
            Return GetPropertyGroups(container, False)
        End Function

        ''' <summary>
        ''' As <see cref="GetPropertyGroups(IObjectPropertyContainer)"/>; when the container is a
        ''' property merged in its parent, its properties without a category take the category of
        ''' the container property, so they join its group in the parent.
        ''' </summary>
        Public Shared Function GetPropertyGroups(ByVal container As IObjectPropertyContainer, ByVal mergeInParent As Boolean) As PropertyGroupCollection
            Dim parentCategory As String = String.Empty
            If mergeInParent AndAlso TypeOf container Is ObjectProperty Then
                Dim parentCatAttrib As System.ComponentModel.CategoryAttribute = DirectCast(container, ObjectProperty).GetAttribute(GetType(System.ComponentModel.CategoryAttribute), True)
                If parentCatAttrib IsNot Nothing Then parentCategory = parentCatAttrib.Category
            End If

            ' Keys are lower-cased, so categories that differ only in case share one group. That
            ' group takes its name from the first property seen with the category.
            Dim groupHash As New Dictionary(Of String, PropertyGroup)
            Dim value As New PropertyGroupCollection

            For Each prop As ObjectProperty In container.Properties
                Dim category As String = parentCategory
                Dim catAttrib As System.ComponentModel.CategoryAttribute = prop.GetAttribute(GetType(System.ComponentModel.CategoryAttribute), True)
                If Not catAttrib Is Nothing Then
                    category = catAttrib.Category
                End If
                ' Named groups appear in order of first occurrence.
                If Not groupHash.ContainsKey(category.ToLower) Then
                    Dim groupp As New PropertyGroup(category)
                    groupHash.Add(category.ToLower, groupp)
                    ' The unnamed group always goes to index 0, no matter when it is first met. It
                    ' holds properties without a CategoryAttribute or with an empty category.
                    ' Example: categories "Size", none and "size", in that order, give groups ""
                    ' then "Size".
                    If String.IsNullOrEmpty(groupp.Name) Then
                        value.Insert(0, groupp)
                    Else
                        value.Add(groupp)
                    End If
                End If
                groupHash(category.ToLower).Properties.Add(prop)
            Next

            Return value
        End Function

        ''' <summary>
        ''' The properties of a group; with recursive, also the properties under each of them, at
        ''' any depth.
        ''' </summary>
        Public Shared Function GetPropertyGroupProperties(ByVal group As PropertyGroup, ByVal recursive As Boolean) As List(Of ObjectProperty)
            Dim result As New List(Of ObjectProperty)
            For Each prop As ObjectProperty In group.Properties
                AddProperty(result, prop, recursive)
            Next
            Return result
        End Function

        Private Shared Sub AddProperty(ByVal result As List(Of ObjectProperty), ByVal prop As ObjectProperty, ByVal recursive As Boolean)
            result.Add(prop)
            If recursive Then
                For Each child As ObjectProperty In prop.Properties
                    AddProperty(result, child, True)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Gets the properties of a container whose value is of the given type. With recursive, the
        ''' containers held by the properties (directly or in a collection) are searched too.
        ''' </summary>
        Public Shared Function GetContainerPropertiesOfValueType(ByVal container As IObjectPropertyContainer, ByVal valueType As Type, ByVal recursive As Boolean) As List(Of ObjectProperty)
            Dim result As New List(Of ObjectProperty)
            For Each prop As ObjectProperty In container.Properties
                If valueType.IsInstanceOfType(prop.Value) Then
                    result.Add(prop)
                End If
                If recursive Then
                    For Each child As IObjectPropertyContainer In GetHeldContainers(prop.Value)
                        result.AddRange(GetContainerPropertiesOfValueType(child, valueType, True))
                    Next
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' Gets the property values of a container that are of type T, searched the same way.
        ''' </summary>
        Public Shared Function GetContainersOfType(Of T)(ByVal container As IObjectPropertyContainer, ByVal recursive As Boolean) As IEnumerable(Of T)
            Dim result As New List(Of T)
            For Each prop As ObjectProperty In GetContainerPropertiesOfValueType(container, GetType(T), recursive)
                result.Add(CType(prop.Value, T))
            Next
            Return result
        End Function

        Private Shared Function GetHeldContainers(ByVal value As Object) As List(Of IObjectPropertyContainer)
            Dim result As New List(Of IObjectPropertyContainer)
            If TypeOf value Is IObjectPropertyContainer Then
                result.Add(CType(value, IObjectPropertyContainer))
            ElseIf TypeOf value Is IEnumerable AndAlso Not TypeOf value Is String Then
                result.AddRange(CType(value, IEnumerable).OfType(Of IObjectPropertyContainer)())
            End If
            Return result
        End Function
    End Class
End Namespace
