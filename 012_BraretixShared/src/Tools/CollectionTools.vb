Imports System.Text
Imports System.Reflection

Namespace Tools
    ''' <summary>
    ''' Provides convenient methods to work with collections.
    ''' </summary>
    Public NotInheritable Class CollectionTools

#Region " Constructors "

        ''' <summary>
        ''' All members are shared; the private constructor prevents instances.
        ''' </summary>
        Private Sub New()
        End Sub

#End Region

#Region " Public methods "

        ''' <overloads>
        ''' Converts the collection to a string, where items are separated by a ", " separator string.
        ''' </overloads>
        ''' <summary>
        ''' Converts the collection to a string, where items are separated by a ", " separator string.
        ''' </summary>
        ''' <param name="collection">The collection to convert to string.</param>
        ''' <returns>The string representation of the collection, with items separated by the default separator.</returns>
        Public Shared Function ConvertListToString(ByVal collection As ICollection) As String

            Return ConvertListToString(collection, ", ")

        End Function

        ''' <summary>
        ''' Converts the collection to a string, where items are separated by <paramref name="separator"/> string.
        ''' </summary>
        ''' <param name="collection">The collection to convert to string.</param>
        ''' <param name="separator">The separator string to use to separate collection's items.</param>
        ''' <returns>The string representation of the collection, with items separated by the default separator.</returns>
        Public Shared Function ConvertListToString(ByVal collection As ICollection, ByVal separator As String) As String
            Dim value As Object
            Dim result As StringBuilder

            If collection Is Nothing Then
                Throw New ArgumentNullException(NameOf(collection))
            End If

            ' Dictionaries are printed as values only, so keys never appear in the result.
            If TypeOf (collection) Is IDictionary Then
                Return ConvertDictionaryToString(CType(collection, IDictionary), separator)
            End If

            result = New StringBuilder()

            ' Nothing items are skipped together with their separator. An empty collection gives
            ' an empty string.
            For Each value In collection
                If value IsNot Nothing Then
                    result.Append(value.ToString())
                    result.Append(separator)
                End If
            Next

            ' Only the final separator is removed, so an item keeps its own trailing characters.
            ' Example: items "a" and "b," joined with ", " give "a, b,".
            If result.Length > 0 Then result.Length -= separator.Length
            Return result.ToString()
        End Function

        ''' <summary>
        ''' Converts the dictionary to a string, where items are separated by <paramref name="separator"/> string.
        ''' </summary>
        ''' <param name="dictionary">The collection to convert to string.</param>
        ''' <param name="separator">The separator string to use to separate collection's items.</param>
        ''' <returns>The string representation of the collection.</returns>
        Private Shared Function ConvertDictionaryToString(ByVal dictionary As IDictionary, ByVal separator As String) As String
            Dim value, itemValue As Object
            Dim result As StringBuilder
            Dim valueProperty As PropertyInfo = Nothing

            If dictionary Is Nothing Then
                Throw New ArgumentNullException(NameOf(dictionary))
            End If

            result = New StringBuilder()

            Dim enumerator As IDictionaryEnumerator = dictionary.GetEnumerator()

            While enumerator.MoveNext()

                itemValue = enumerator.Current
                ' The Value property is looked up on the first entry's type and reused for every
                ' entry. For a non-generic dictionary, the entries are DictionaryEntry values.
                If valueProperty Is Nothing Then
                    valueProperty = itemValue.GetType().GetProperty("Value")
                End If

                value = valueProperty.GetValue(itemValue, Nothing)
                If value IsNot Nothing Then
                    result.Append(value.ToString())
                    result.Append(separator)
                End If
            End While

            If result.Length > 0 Then result.Length -= separator.Length
            Return result.ToString()
        End Function

        ''' <summary>
        ''' Compares two lists and returns a value indicating whether they are
        ''' identical.
        ''' </summary>
        ''' <param name="list1">The first list</param>
        ''' <param name="list2">The second list</param>
        ''' <returns>True if the lists are identical; false otherwise</returns>
        Public Shared Function ListsEqual(ByVal list1 As IList, ByVal list2 As IList) As Boolean
            Dim ix As Int32

            ' Two Nothing lists compare equal; Nothing and a list never do.
            If list1 Is Nothing AndAlso list2 Is Nothing Then
                Return True
            ElseIf list1 Is Nothing OrElse list2 Is Nothing Then
                Return False
            End If

            If list1.Count <> list2.Count Then
                Return False
            Else
                For ix = 0 To list1.Count - 1
                    ' Object.Equals tolerates Nothing items and otherwise uses the item's own
                    ' Equals. Comparison is by position, so the same items in another order are
                    ' unequal.
                    If Not Object.Equals(list1.Item(ix), list2.Item(ix)) Then
                        Return False
                    End If
                Next
            End If

            Return True

        End Function

#End Region

    End Class

    ''' <summary>
    ''' Wraps a Comparison delegate so it can be passed where either the generic or the non-generic
    ''' IComparer is required.
    ''' </summary>
    Public Class ComparisonComparer(Of T)
        Implements IComparer(Of T)
        Implements IComparer

        Private m_Comparison As Comparison(Of T)

        Public Sub New(ByVal comparison As Comparison(Of T))
            m_Comparison = comparison
        End Sub

        Public Function Compare(ByVal x As T, ByVal y As T) As Int32 Implements IComparer(Of T).Compare
            Return m_Comparison.Invoke(x, y)
        End Function

        Private Function IComparer_Compare(x As Object, y As Object) As Int32 Implements IComparer.Compare
            ' CType throws InvalidCastException when an argument cannot be converted to T.
            Return Compare(CType(x, T), CType(y, T))
        End Function
    End Class
End Namespace
