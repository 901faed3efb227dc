' Defines a serializable exception that signals a circular reference. Each constructor only
' forwards to Exception, and the class adds no data of its own.
Imports Braretix.Gpl.Model.Shapes.Blocks

Namespace Compilation
    ''' <summary>
    ''' Represents a circular reference 
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class CircularReferenceException
        Inherits Exception


#Region "Constructors"

        Public Sub New()
            ' Default constructor
        End Sub

        ''' <summary>
        ''' This is the deserialization constructor, which rebuilds the exception from serialized
        ''' data through the base class.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
                          ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

#End Region

    End Class
End Namespace
