' Builds a fixed logger name from one shared prefix, and callers read it without creating an
' instance.
Namespace Tools

    Public NotInheritable Class LoggerNameProvider

        ''' <summary>
        ''' The constructor is private, so callers use the shared property instead of creating an
        ''' instance.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "Const declaration"

        ''' <summary>
        ''' Shared prefix that the property's own suffix is appended to.
        ''' </summary>
        Private Shared _AsemblyLogginName = "ErrorManager:Graphics"

#End Region

#Region "Methods"

#Region "Charts"

        Public Shared ReadOnly Property TrendLog As String
            Get
                ' Appends the chart part, giving "ErrorManager:Graphics.TrendLog".
                Return _AsemblyLogginName & ".TrendLog"
            End Get
        End Property

#End Region

#End Region

    End Class

End Namespace
