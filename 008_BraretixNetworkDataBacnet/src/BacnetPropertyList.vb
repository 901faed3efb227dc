''' <summary>
''' Represents a base class for list of BacnetProperty
''' Gets a BacnetProperty by index or by name
''' </summary>
Public Class BacnetPropertyList
    Inherits List(Of BacnetProperty)

    '' Return the BacnetPropertybased on the desired index.
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As BacnetProperty
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Return the BacnetProperty based on his Name.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal name As String) As BacnetProperty
        Get
            ' Names match case-insensitively with the invariant culture. The first match wins
            ' when names repeat, and Nothing is returned when none matches.
            For Each prop As BacnetProperty In Me
                If prop.Name.Equals(name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return prop
                End If
            Next
            '' if we don't find the property into the list then return Nothing
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Return the BacnetProperty based on his PropertyIdentifier.
    ''' </summary>
    Public Function GetPropertyFromIdentifier(ByVal identifier As PropertyIdentifier) As BacnetProperty
        ' Properties without a PropertyIdentifierAttribute report Unknown, so searching for
        ' Unknown returns the first such property. The first match wins, and Nothing is
        ' returned when none matches.
        For Each item As BacnetProperty In Me
            If item.PropertyIdentifier = identifier Then
                Return item
            End If
        Next
        '' if we don't find the property into the list then return Nothing
        Return Nothing
    End Function

End Class
