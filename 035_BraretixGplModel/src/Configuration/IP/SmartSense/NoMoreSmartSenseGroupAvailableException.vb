' Exception for when no further group instance of a type can be used. The parameterless
' constructor and the message constructor with a null or empty message both fall back to the
' default text with 0 as the maximum.
Imports System.Runtime.Serialization

Namespace Configuration.IP.SmartSense
    ''' <summary>
    ''' Represents the fact that no more group instance of a given type may be used.
    ''' </summary>
    <Serializable()> _
    Public Class NoMoreSmartSenseGroupAvailableException
        Inherits ApplicationException

#Region " Constants "

        Public Const NoMoreSmartSenseGroupDefaultMessage As String = _
                "No more group available. Maximum is {0}."

#End Region

#Region " Constructors "

        Public Sub New()
            ' The placeholder is filled with 0, so this message always reads "Maximum is 0."
            MyBase.New(String.Format(NoMoreSmartSenseGroupDefaultMessage, 0))
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public Sub New(ByVal message As String)
            ' Only a null or empty message is replaced by the default text; any other message is
            ' passed through unchanged.
            MyBase.New(If(String.IsNullOrEmpty(message), String.Format(NoMoreSmartSenseGroupDefaultMessage, 0), message))
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

#End Region

    End Class

End Namespace
