''' <summary>
''' Extends IDatabaseFileContainer with read-only Handle and Directory strings.
''' </summary>
Public Interface IBacnetDatabaseFileContainer

    Inherits IDatabaseFileContainer

    ReadOnly Property Handle As String
    ReadOnly Property Directory As String

End Interface
