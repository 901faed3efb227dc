' Import handler for IP2 control numeric variables. It names the resource type to create, the
' import info type to read for each item, and the request names "List" and "Read" for the base
' handler.
Namespace Configuration.Import.IP2
    Public Class IP2ControlNumericVariableImportHandler
        Inherits IP2ResourceImportHandler

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property ImportedObjectType As Type
            Get
                Return GetType(Configuration.IP2.IP2ControlNumericVariableResource)
            End Get
        End Property

        ''' <inheritdoc/>
        Public Overrides ReadOnly Property ImportInfoType As Type
            Get
                Return GetType(IP2ControlNumericVariableImportInfo)
            End Get
        End Property

        ''' <summary>
        ''' Name of the device request used to list importable items; ReadRequestName gives the one
        ''' used to read a single item.
        ''' </summary>
        Protected Overrides ReadOnly Property ListRequestName As String
            Get
                Return "List"
            End Get
        End Property

        Protected Overrides ReadOnly Property ReadRequestName As String
            Get
                Return "Read"
            End Get
        End Property

        Public Sub New(ByVal project As Project)
            MyBase.New(project)

        End Sub

    End Class

End Namespace
