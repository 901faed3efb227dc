Imports Braretix.Shared.Collections
Imports System.Runtime.Serialization

Namespace CodeLibrary

    ''' <summary>
    ''' Custom list type for Code Library Node to allow search by name.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class CodeLibraryNodeCollection
        Inherits PowerList(Of CodeLibraryNode)

#Region "Properties"
        ''' <summary>
        ''' Find a specific node by name
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As CodeLibraryNode
            Get
                ' Matching is case-insensitive with the invariant culture, e.g. "loops" finds
                ' "LOOPS". The first match wins, and no match gives Nothing rather than an
                ' exception.
                Dim index As Integer = IndexOf(name)

                If index = -1 Then
                    Return Nothing
                Else
                    Return Me(index)
                End If
            End Get
        End Property
#End Region

#Region "Constructor"

        Public Sub New()
        End Sub


        ''' <summary>
        ''' Serialization constructor; the list state is restored by PowerList.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

#Region "Functions"

        ''' <summary>
        ''' Find the specified node index using it's name.
        ''' </summary>
        ''' <param name="name"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function IndexOf(ByVal name As String) As Integer
            ' Linear scan, so among nodes with equal names the lowest index is returned.
            Dim i As Integer
            For i = 0 To Count - 1
                If String.Equals(Me(i).Name, name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return i
                End If
            Next
            Return -1
        End Function


        ''' <summary>
        ''' Indicates whether the collection contains a node with the specified name.
        ''' </summary>
        ''' <param name="name"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function Contains(ByVal name As String) As Boolean
            Return IndexOf(name) <> -1
        End Function

#End Region


    End Class


End Namespace
