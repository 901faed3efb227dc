' Exception that carries the dependency collection whose sort failed, so a handler can inspect its
' entries. Each constructor stores that collection, and the longer ones also pass the message and
' inner exception to the base Exception.
Namespace Assemblies
Public Class AssemblyDependencySortException
    Inherits Exception

#Region " Instance data "
    Private m_Collection As AssemblyDependencyInfoCollection
#End Region

    ''' <summary>
    ''' Gets the collection having failed to sort.
    ''' </summary>
    Public ReadOnly Property Collection As AssemblyDependencyInfoCollection
        Get
            Return m_Collection
        End Get
    End Property

    ''' <summary>
    ''' With no message given, the base Exception supplies its own default text.
    ''' </summary>
    Public Sub New(ByVal collection As AssemblyDependencyInfoCollection)
        m_Collection = collection
    End Sub

    Public Sub New(ByVal collection As AssemblyDependencyInfoCollection, ByVal message As String)
        MyBase.New(message)
        m_Collection = collection
    End Sub

    Public Sub New(ByVal collection As AssemblyDependencyInfoCollection,
                   ByVal message As String,
                   ByVal innerExeption As Exception)
        MyBase.New(message, innerExeption)
        m_Collection = collection
    End Sub
End Class
End Namespace
