Option Strict On
Option Explicit On


Namespace Configuration
    ''' <summary>
    ''' Implementation for a <see cref="IResourceConfigurationData"/> to hold json formatted data
    ''' </summary>
    Public Class JsonResourceConfigurationData
        Implements IResourceConfigurationData


        ''' <summary>
        ''' Gets or sets the optional context for the data.
        ''' </summary>
        Public Property Context As System.Object Implements IResourceConfigurationData.Context

        ''' <summary>
        ''' Gets or sets the rules for data.
        ''' </summary>
        Public Property Data As System.String

        ''' <summary>
        ''' Gets a value indicating whether this data is consider empty.
        ''' </summary>
        Public ReadOnly Property IsEmpty As System.Boolean Implements IResourceConfigurationData.IsEmpty
            Get
                ' Both Nothing and "" count as empty. Whitespace such as "  " does not.
                Return String.IsNullOrEmpty(Data)
            End Get
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The data is stored as given, with no JSON validation.
        ''' </summary>
        Public Sub New(data As String)
            Me.Data = data
        End Sub


    End Class
End Namespace
