' Specializes the inherited IP2 resource import for BACnet analog values by overriding the
' imported resource type, the import-info type and the names of the list and read requests.
Namespace Configuration.Import.IP2
    ''' <summary>
    ''' Imports analog values through the "ListBacnet" and "ReadBacnet" requests. Numeric variables
    ''' use "List" and "Read" instead.
    ''' </summary>
    Public Class IP2AnalogValueImportHandler
        Inherits IP2ResourceImportHandler

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property ImportedObjectType As Type
            Get
                Return GetType(Configuration.IP2.IP2BacnetAnalogValueResource)
            End Get
        End Property

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property ImportInfoType As Type
            Get
                Return GetType(IP2AnalogValueImportInfo)
            End Get
        End Property

        ''' <summary>
        ''' The request name is returned as a fixed literal, so every instance uses the same list
        ''' request.
        ''' </summary>
        Protected Overrides ReadOnly Property ListRequestName As String
            Get
                Return "ListBacnet"
            End Get
        End Property

        Protected Overrides ReadOnly Property ReadRequestName As String
            Get
                Return "ReadBacnet"
            End Get
        End Property

        ''' <summary>
        ''' Only passes the project to the base constructor, since this class holds no fields of its
        ''' own.
        ''' </summary>
        Public Sub New(ByVal project As Project)
            MyBase.New(project)

        End Sub

    End Class

End Namespace
