Imports System.Runtime.Serialization

Namespace Lon.Drf
    ''' <summary>
    ''' Represents the exceptions regarding Data Resource Files (DRF for short) related exceptions. E.g.: Invalid data is given.
    ''' </summary>
    <Serializable()>
    Public Class DrfException
        Inherits Exception

#Region " Ctors "
        ''' <summary>
        ''' Constructs a <see cref="DrfException" /> instance.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Constructs a <see cref="DrfException" /> instance.
        ''' </summary>
        ''' <param name="info">A <see cref="System.Runtime.Serialization.SerializationInfo"/> that contains the information necessary to serialize the <see cref="DrfException"/>.</param>
        ''' <param name="context">A <see cref="System.Runtime.Serialization.StreamingContext"/> that contains the context for the serialization.</param>
        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            ' This rebuilds the exception from serialized data, which the Serializable attribute
            ' needs in order to round-trip. The class adds no state of its own.
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Constructs a <see cref="DrfException" /> instance.
        ''' </summary>
        ''' <param name="message">The message that describes the error.</param>
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        ''' <summary>
        ''' Constructs a <see cref="DrfException" /> instance.
        ''' </summary>
        ''' <param name="message">The message that describes the error.</param>
        ''' <param name="innerException">The <see cref="Exception" /> that is the cause of the current exception, or Nothing if no inner exception is specified.</param>
        Public Sub New(message As String, innerException As Exception)
            ' The causing exception is kept as InnerException, so its own stack trace stays
            ' available.
            MyBase.New(message, innerException)
        End Sub

#End Region
    End Class
End Namespace
