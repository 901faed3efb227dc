Imports Braretix.Gpl.Model.Shapes.Blocks
Namespace Compilation

    ''' <summary>
    ''' Exception class raised when we are not able to find the source of a tag.
    ''' </summary>
    <Serializable()>
    Public Class MissingTagSourceException
        Inherits Exception
#Region "Properties"

        ''' <summary>
        ''' Gets the incoming Tag for which no source was found.
        ''' </summary>
        Public ReadOnly Property TagMissingSource As IncomingTag

#End Region

#Region "Constructors"
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Leaves Message as the default Exception text, so handlers should report the tag itself.
        ''' </summary>
        Public Sub New(tagMissingSource As IncomingTag)
            Me.TagMissingSource = tagMissingSource
        End Sub

        ''' <summary>
        ''' TagMissingSource is not restored here, so it is Nothing after deserialization.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(message As String, tagMissingSource As IncomingTag)
            MyBase.New(message)
            Me.TagMissingSource = tagMissingSource
        End Sub

        Public Sub New(message As String, tagMissingSource As IncomingTag, innerException As Exception)
            MyBase.New(message, innerException)
            Me.TagMissingSource = tagMissingSource
        End Sub
#End Region

    End Class
End Namespace
