' Holds controller data-store content as plain objects: a resource entry, keyed by a type string
' and a number, owns a list of property records, each with a path, a value and a specificity flag.
Namespace Configuration.IP
Public Class IPControllerSpecificDataStoreResourceEntry
    Implements IControllerSpecificDataStoreEntry

    Public Property ResourceType As String
    ''' <summary>
    ''' Stays -1 when the parameterless constructor is used.
    ''' </summary>
    Public Property ResourceNumber As Integer = -1
    ''' <summary>
    ''' Read-only with an initializer, so each entry starts with its own empty list that callers
    ''' fill but cannot replace.
    ''' </summary>
    Public ReadOnly Property Properties As New List(Of IPControllerSpecificDataStoreResourceProperty)

    Public Sub New()

    End Sub

    Public Sub New(ByVal resourceType As String, ByVal resourceNumber As String)
        Me.ResourceType = resourceType
        ' CInt throws InvalidCastException on non-numeric text; "12" gives 12.
        Me.ResourceNumber = CInt(resourceNumber)
    End Sub
End Class

Public Class IPControllerSpecificDataStoreResourceProperty
    Public Property Path As String
    Public Property Value As String
    Public Property IsSpecific As Boolean

    ''' <summary>
    ''' Leaves Path and Value as Nothing and IsSpecific False.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal path As String,
                   ByVal value As String,
                   ByVal isSpecific As Boolean)
        Me.Path = path
        Me.Value = value
        Me.IsSpecific = isSpecific
    End Sub
End Class
End Namespace
