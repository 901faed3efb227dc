Imports Braretix.Shared.Properties

Namespace Asn

    ''' <summary>
    ''' Stores a list of element to be encoded as a sequence.
    ''' </summary>    
    <AsnSequence()> _
    Public Class SequenceOfWrapper(Of T)

#Region "Fields"

        ''' <summary>
        ''' The list of elements encoded in a sequence.
        ''' </summary>        
        <AsnSequenceOf()> _
        Public Objects As ObjectPropertyCollection(Of T)

#End Region

#Region "Ctor"

        ''' <summary>
        ''' Ctor
        ''' </summary>        
        Public Sub New()
            ' Objects is created here so it is never Nothing after construction. Creating the
            ' wrapper through Activator uses this parameterless constructor.
            Me.Objects = New ObjectPropertyCollection(Of T)()
        End Sub

#End Region

    End Class

End Namespace
