' Serializable list of Snippet objects built on PowerList, with a serialization constructor that
' hands restoring the items to the base list.
Imports System.Runtime.Serialization
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Serialization

Namespace Model
	<Serializable()> _
    Public Class SnippetCollection
        Inherits PowerList(Of Snippet)

        ' Methods
        Public Sub New()
        End Sub

        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class
End Namespace
