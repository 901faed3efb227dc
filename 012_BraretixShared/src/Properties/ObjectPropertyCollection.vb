Namespace Properties


    ''' <summary>
    ''' Represents a list of object properties (or derived classes).
    ''' </summary>
    ''' <typeparam name="T">
    ''' The type of element in the list. It must be of a type that can be assigned to <see cref="ObjectProperty"/>.
    ''' </typeparam>
    <Serializable()> _
    Public Class ObjectPropertyCollection(Of T)
        Inherits Braretix.Shared.Collections.PowerList(Of T)

        ''' <summary>
        ''' Gets an element of the list by its name (Case insensitive).
        ''' </summary>
        ''' <param name="name">
        ''' The property name (Case insensitive).
        ''' </param>
        ''' <value>
        ''' The element with the specified name. If none is found, the default value for the type is returned.
        ''' </value>
        ''' <returns>
        ''' An element with the specified name. If none is found, the default value for the type is returned.
        ''' </returns>
        Default Public Overloads Property Item(ByVal name As String) As T
            Get
                ' Elements that are not ObjectProperty are skipped. Names compare
                ' case-insensitively with the invariant culture, so "Width" and "WIDTH" find the
                ' same element. When names are duplicated, the first element in list order wins.
                For Each element As Object In Me
                    If TypeOf element Is ObjectProperty AndAlso String.Equals(DirectCast(element, ObjectProperty).Name, name, StringComparison.InvariantCultureIgnoreCase) Then
                        Return CType(element, T)
                    End If
                Next
                ' No match gives Nothing, the default of T. Contains relies on this result.
                Return Nothing
            End Get
            Set(ByVal value As T)
                ' i tracks the position of the enumerated element so the match can be written back
                ' through the integer indexer. When no name matches, the assignment is dropped
                ' silently and nothing is added.
                Dim i As Integer
                For Each element As Object In Me
                    If TypeOf element Is ObjectProperty AndAlso String.Equals(DirectCast(element, ObjectProperty).Name, name, StringComparison.InvariantCultureIgnoreCase) Then
                        ' The element is replaced in place at the first match. The loop is left
                        ' right after, so the enumerator never advances past the change.
                        Me.Item(i) = value
                        Exit Property
                    End If
                    i += 1
                Next
            End Set
        End Property

        ''' <summary>
        ''' Initializes a new instance of the collection.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the collection from serialized data.
        ''' </summary>
        ''' <param name="info">
        ''' A <see cref="System.Runtime.Serialization.SerializationInfo"></see> object that holds the serialized object data.
        ''' </param>
        ''' <param name="context">
        ''' The <see cref="System.Runtime.Serialization.StreamingContext"></see> that contains contextual information about the source or destination.
        ''' </param>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Creates a new collection containing all the elements of the current collection that are of the same type (or derived type) as P.
        ''' </summary>
        ''' <typeparam name="P">
        ''' The property type to use.
        ''' </typeparam>
        ''' <returns>
        ''' A new collection containing elements of type P.
        ''' </returns>
        Public Function ToCollectionOfPropertyType(Of P)() As ObjectPropertyCollection(Of P)
            ' Filtering is by the element's own type. The result is a new, independent collection,
            ' so adding to it or removing from it leaves this one unchanged.
            Dim col As New ObjectPropertyCollection(Of P)
            For Each element As Object In Me
                If TypeOf element Is P Then
                    col.Add(CType(element, P))
                End If
            Next
            Return col
        End Function

        ''' <summary>
        ''' Creates a new read only collection containing all the elements of the current collection that are of the same type (or derived type) as P.
        ''' </summary>
        ''' <typeparam name="P">
        ''' The property type to use.
        ''' </typeparam>
        ''' <returns>
        ''' A new read only collection containing elements of type P.
        ''' </returns>
        Public Function ToReadOnlyCollectionOfPropertyType(Of P)() As System.Collections.ObjectModel.ReadOnlyCollection(Of P)
            ' The read-only wrapper sits over a fresh copy, so it is a snapshot. Later changes to
            ' this collection do not show through it.
            Return New System.Collections.ObjectModel.ReadOnlyCollection(Of P)(ToCollectionOfPropertyType(Of P)())
        End Function

        ''' <summary>
        ''' Creates a new collection containing all the elements of the current collection that have a value of the same type (or derived type) as P.
        ''' </summary>
        ''' <typeparam name="P">
        ''' The value type to use.
        ''' </typeparam>
        ''' <returns>
        ''' A new collection containing elements with a value of type P.
        ''' </returns>
        Public Function ToCollectionOfValueType(Of P)() As ObjectPropertyCollection(Of T)
            Dim col As New ObjectPropertyCollection(Of T)
            For Each element As Object In Me
                ' Selection is by each property's declared ValueType, not by its current Value. A
                ' property whose Value is Nothing still qualifies.
                If TypeOf element Is ObjectProperty AndAlso GetType(P).IsAssignableFrom(DirectCast(element, ObjectProperty).ValueType) Then
                    col.Add(CType(element, T))
                End If
            Next
            Return col
        End Function

        ''' <summary>
        ''' Creates a new read only collection containing all the elements of the current collection that have a value of the same type (or derived type) as P.
        ''' </summary>
        ''' <typeparam name="P">
        ''' The value type to use.
        ''' </typeparam>
        ''' <returns>
        ''' A new read only collection containing elements with a value of type P.
        ''' </returns>
        Public Function ToReadOnlyCollectionOfValueType(Of P)() As System.Collections.ObjectModel.ReadOnlyCollection(Of T)
            ' Also a snapshot, built over a fresh copy at call time.
            Return New System.Collections.ObjectModel.ReadOnlyCollection(Of T)(ToCollectionOfValueType(Of P)())
        End Function

        ''' <summary>
        ''' Creates a new collection containing the value of all properties of the current collection that have a value of the same type (or derived type) as P.
        ''' </summary>
        ''' <typeparam name="P">
        ''' The type of the value of the collection items to use.
        ''' </typeparam>
        ''' <returns>
        ''' A new collection containing values of type P.
        ''' </returns>
        ''' <remarks>
        ''' The values can be easily used to initialize the value of another collection.
        ''' </remarks>
        Public Function ToValueCollection(Of P)() As List(Of P)
            Dim col As New List(Of P)
            ' ObjectProperty elements contribute their Value. Any other element contributes itself
            ' when it is a P.
            For Each element As Object In Me
                If TypeOf element Is ObjectProperty Then
                    ' An ObjectProperty whose ValueType does not fit P is skipped even when the
                    ' element itself is a P, because the ElseIf branch is never reached for it.
                    If GetType(P).IsAssignableFrom(DirectCast(element, ObjectProperty).ValueType) Then
                        col.Add(CType(DirectCast(element, ObjectProperty).Value, P))
                    End If
                ElseIf TypeOf element Is P Then
                    col.Add(CType(element, P))
                End If
            Next
            Return col
        End Function

        ''' <summary>
        ''' Creates a new read only collection containing the value of all properties of the current collection that have a value of the same type (or derived type) as P.
        ''' </summary>
        ''' <typeparam name="P">
        ''' The type of the value of the collection items to use.
        ''' </typeparam>
        ''' <returns>
        ''' A new read only collection containing values of type P.
        ''' </returns>
        ''' <remarks>
        ''' The values can be easily used to initialize the value of another collection.
        ''' </remarks>
        Public Function ToReadOnlyValueCollection(Of P)() As System.Collections.ObjectModel.ReadOnlyCollection(Of P)
            ' Built over a fresh List, so the values are captured at call time and later changes
            ' to the properties do not show.
            Return New System.Collections.ObjectModel.ReadOnlyCollection(Of P)(ToValueCollection(Of P)())
        End Function




        ''' <summary>
        ''' Determines whether the collection contains a specific property.
        ''' </summary>
        ''' <param name="name">
        ''' The name of the property to locate.
        ''' </param>
        Public Function Contains(ByVal name As String) As Boolean
            ' Uses the same lookup as the name indexer: case-insensitive, first match, and limited
            ' to ObjectProperty elements.
            Return Not Me.Item(name) Is Nothing
        End Function

        ''' <summary>
        ''' Return a <see cref="ObjectProperty"></see> from the collection whose XmlElementName matches the passed value.
        ''' </summary>
        ''' <returns>
        ''' The first <see cref="ObjectProperty"></see> object found whose XmlElementName equals the passed value, or null if no <see cref="ObjectProperty"></see> is found.
        ''' </returns>
        ''' <remarks>
        ''' This function is really useful when performing an Xml template generation, as the "name" of the element may contain "weird" characters
        ''' (like spaces) that are actually replaced by fixed characters (like underscore) in the Xml document. Thus, to retrivew the <see cref="ObjectProperty"></see>
        ''' from it's xml element name, a specific loop and check over the collection is required. This function does that for you.
        ''' </remarks>
        Public Function GetPropertyFromXmlElementName(ByVal elementName As String) As ObjectProperty
            For Each prop As Object In Me
                ' Matching ignores case and returns the first match. The result is Nothing when
                ' nothing matches or when the list holds no ObjectProperty elements.
                If TypeOf prop Is ObjectProperty AndAlso String.Equals(DirectCast(prop, ObjectProperty).XmlElementName, elementName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return DirectCast(prop, ObjectProperty)
                End If
            Next
            Return Nothing
        End Function

    End Class

End Namespace
