''' <summary>
''' A serializable list of IDocument items built on PowerList. The private constructor passes the
''' serialization data to the base class so deserialization can rebuild the list.
''' </summary>
<Serializable()> _
Public Class DocumentCollection

    Inherits Braretix.Shared.Collections.PowerList(Of IDocument)

#Region " Ctor "

    Public Sub New()
        MyBase.New()
    End Sub

    Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

End Class
