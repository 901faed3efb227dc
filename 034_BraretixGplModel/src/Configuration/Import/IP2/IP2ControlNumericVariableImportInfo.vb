' Describes a key-identified IP2 numeric variable to import and reads it from JSON. The reader
' copies the key field into Name and description into Description, while Key itself is set only
' through the constructor.
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json

Namespace Configuration.Import.IP2
    ''' <summary>
    ''' A class containing information to import a iP2 numeric variable.
    ''' </summary>
    <ObjectJsonReader(GetType(IP2ControlNumericVariableImportInfoJsonReader))>
    Public Class IP2ControlNumericVariableImportInfo
        Inherits KeyBasedResourceImportInfo
        Implements IReadableObject

        ''' <summary>
        ''' KeyBasedResourceImportInfo keeps the key read-only; its AreKeysEqual compares keys
        ''' ignoring case under the invariant culture.
        ''' </summary>
        Public Sub New(ByVal key As String)
            MyBase.New(key)

        End Sub

    End Class

    Public Class IP2ControlNumericVariableImportInfoJsonReader
        Inherits GenericJsonReflectionReader(Of IP2ControlNumericVariableImportInfo)

        ''' <summary>
        ''' The JSON "key" field is read into Name, not into the Key property.
        ''' </summary>
        Private _PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo) = New List(Of IJsonProperyReflectionReadInfo)() From {
            New JsonProperyReflectionReadInfo(Of String)(NameOf(IP2ControlNumericVariableImportInfo.Name), "key"),
            New JsonProperyReflectionReadInfo(Of String)(NameOf(IP2ControlNumericVariableImportInfo.Description), "description")
            }

        Protected Overrides ReadOnly Property PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo)
            Get
                Return Me._PropertyReflectionReadInfos
            End Get
        End Property

    End Class

End Namespace
