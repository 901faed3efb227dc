Imports Braretix.Gpl.Model.Configuration.IP


Namespace Configuration.IP.SmartSense


    ''' <summary>
    ''' Holds exception data
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class NoMoreSmartSenseValueAvailableException
        Inherits System.ApplicationException
        ''' <summary>
        ''' {0} is filled with the maximum number of values.
        ''' </summary>
        Public Const NoMoreSmartSenseValueDefaultMessage As String = "No more value available. Maximum is {0}."

        ''' <summary>
        ''' Default Ctor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' Without a message the maximum shows as 0: "No more value available. Maximum is 0."
            MyBase.New(String.Format(NoMoreSmartSenseValueDefaultMessage, 0))
        End Sub


        ''' <summary>
        ''' Serialization Ctor
        ''' </summary>
        ''' <param name="info">Serialization info</param>
        ''' <param name="context">Serialization context</param>
        ''' <remarks></remarks>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.new(info, context)
        End Sub

        ''' <summary>
        ''' Ctor
        ''' </summary>
        ''' <param name="message">Exception message</param>
        ''' <remarks></remarks>
        Public Sub New(message As String)
            ' A null or empty message falls back to the default text with 0 as the maximum.
            MyBase.New(If(String.IsNullOrEmpty(message), String.Format(NoMoreSmartSenseValueDefaultMessage, 0), message))
        End Sub

        ''' <summary>
        ''' Ctor
        ''' </summary>
        ''' <param name="message">Exception message</param>
        ''' <param name="innerException">Inner exception</param>
        ''' <remarks></remarks>
        Public Sub New(message As String, innerException As System.Exception)
            ' Unlike the single-argument constructor, an empty message is passed on unchanged.
            MyBase.New(message, innerException)
        End Sub
    End Class
End Namespace
