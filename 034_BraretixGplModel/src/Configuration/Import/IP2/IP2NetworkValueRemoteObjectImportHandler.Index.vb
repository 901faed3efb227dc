Namespace Configuration.Import.IP2

  Partial Public Class IP2NetworkValueRemoteObjectImportHandler

    ''' <summary>
    ''' A network value owned by its remote device takes the next index free in the project,
    ''' starting from the first one.
    ''' </summary>
    Private Function GetNextResourceIndexOwnedByDevice(importInfo As IP2NetworkValueRemoteObjectImportInfo) As Integer
      Return GetAutoIncrementHelper().AutoIncrement(CodeLibrary.AutoIncrementMode.ToNextResource, ImportedObjectType, -1)
    End Function

    ''' <summary>
    ''' A network value not owned by a device takes the next index free in the project.
    ''' </summary>
    Private Function GetNextResourceIndexNotOwnedByDevice() As Integer
      Return GetAutoIncrementHelper().AutoIncrement(CodeLibrary.AutoIncrementMode.ToNextResource, ImportedObjectType, -1)
    End Function

  End Class

End Namespace
