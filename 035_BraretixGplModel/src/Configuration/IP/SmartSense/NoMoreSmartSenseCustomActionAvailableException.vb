' Exception raised when no further SmartSense custom action can be allocated because the maximum
' has been reached. Its message comes from a format string that names the maximum.
Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' No more custom action available.
    ''' </summary>
    ''' <remarks>Related to BACnet SEQ constraint.</remarks>
    <Serializable()> _
    Public Class NoMoreSmartSenseCustomActionAvailableException
        Inherits ApplicationException

#Region "Attributes"
        Public Const NoMoreSmartSenseCustomActionDefaultMessage As String = "No more custom action available. Maximum is {0}."
        Private Const NoMoreSmartSenseCustomActionDefaultMaximum As Integer = 256
#End Region ' Attributes

#Region "Methods"
        Public Sub New()
            ' The parameterless form gives "No more custom action available. Maximum is 256."
            MyBase.New(String.Format(NoMoreSmartSenseCustomActionDefaultMessage, NoMoreSmartSenseCustomActionDefaultMaximum))
        End Sub

        ''' <summary>
        ''' Serialization constructor, needed so the Serializable exception can be rebuilt when it
        ''' is deserialized.
        ''' </summary>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(message As String)
            ' A null or empty message falls back to the default text, but with 0 as the maximum
            ' instead of 256.
            MyBase.New(If(String.IsNullOrEmpty(message), String.Format(NoMoreSmartSenseCustomActionDefaultMessage, 0), message))
        End Sub

        Public Sub New(message As String, innerException As Exception)
            ' This overload passes the message through unchanged, with no fallback for an empty
            ' message.
            MyBase.New(message, innerException)
        End Sub
#End Region ' Methods
    End Class
End Namespace
