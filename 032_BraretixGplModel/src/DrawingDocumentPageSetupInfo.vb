' Page setup for drawing documents. It serializes exactly as its base does and hands both
' page-size checks to DrawingDocument's shared rules, so the PageSize setter, CopyFrom and
' SetSerializedPageSizeValue all follow them.
Imports System.Drawing

<Serializable()> _
Public Class DrawingDocumentPageSetupInfo
    Inherits DocumentPageSetupInfo

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

        MyBase.GetObjectData(info, context)

    End Sub

    Protected Overrides Sub SetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo)

        MyBase.SetObjectData(info)

    End Sub

    Protected Overrides Function IsPageSizeValid(ByVal value As Size) As Boolean

        Return CBool(DrawingDocument.IsPageSizeValid(value))

    End Function

    ''' <summary>
    ''' Replaces the base check completely; what is thrown is decided by
    ''' DrawingDocument.ValidatePageSize.
    ''' </summary>
    Protected Overrides Sub ValidatePageSize(ByVal value As Size)

        DrawingDocument.ValidatePageSize(value)

    End Sub

End Class
