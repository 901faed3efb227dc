' Describes a number-identified IP2 analog value to import and reads it from JSON. The reader
' copies the object-name field into Name and description into Description by reflection, while the
' number comes only through the constructor.
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json

Namespace Configuration.Import.IP2
    ''' <summary>
    ''' A class containing information to import a iP2 analog value.
    ''' </summary>
    <ObjectJsonReader(GetType(IP2AnalogValueImportInfoJsonReader))>
    Public Class IP2AnalogValueImportInfo
        Inherits NumberBasedResourceImportInfo
        Implements IReadableObject

        ''' <summary>
        ''' NumberBasedResourceImportInfo stores the number and derives Index as number minus one,
        ''' so number 1 gives index 0.
        ''' </summary>
        Public Sub New(ByVal number As Integer)
            MyBase.New(number)

        End Sub

    End Class

    Public Class IP2AnalogValueImportInfoJsonReader
        Inherits GenericJsonReflectionReader(Of IP2AnalogValueImportInfo)

        ''' <summary>
        ''' Only these two JSON fields are read; Number is not among them.
        ''' </summary>
        Private _PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo) = New List(Of IJsonProperyReflectionReadInfo)() From {
            New JsonProperyReflectionReadInfo(Of String)(NameOf(IP2AnalogValueImportInfo.Name), "object-name"),
            New JsonProperyReflectionReadInfo(Of String)(NameOf(IP2AnalogValueImportInfo.Description), "description")
            }

        Protected Overrides ReadOnly Property PropertyReflectionReadInfos As List(Of IJsonProperyReflectionReadInfo)
            Get
                Return Me._PropertyReflectionReadInfos
            End Get
        End Property

    End Class

End Namespace
