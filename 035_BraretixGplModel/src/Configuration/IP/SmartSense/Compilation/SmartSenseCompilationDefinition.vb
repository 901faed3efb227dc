' Holds named string definitions used in SmartSense compilation configuration. Each definition is
' a fixed name/value pair set once in its constructor. A list-backed collection stores definitions
' in insertion order, refuses Nothing and skips repeats. A generic collection writer outputs the
' set as a Definitions element.
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP.SmartSense.Compilation

''' <summary>
''' Same ICollection pattern as the custom action collection, applied to definitions.
''' </summary>
<XmlElementName("Definitions")>
<ObjectXmlWriter(GetType(SmartSenseCompilationDefinitionCollectionXmlWriter))>
Public Class SmartSenseCompilationDefinitionCollection
    Implements ICollection(Of SmartSenseCompilationDefinition), Braretix.Shared.ObjectWrite.IWritableObject

#Region "Fields"
    Private m_Elements As New List(Of SmartSenseCompilationDefinition)
#End Region

#Region "Public Methods"

    Public Sub Add(ByVal element As SmartSenseCompilationDefinition) Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationDefinition).Add

        If element Is Nothing Then
            Throw New ArgumentNullException("element", "Collection element cannot be null")
        End If

        ' Repeats are found with the list's Contains. Definition does not override Equals, so only
        ' the very same instance counts as a repeat, and two separate definitions with equal name
        ' and value are both kept.
        If Not Me.Contains(element) Then
            Me.m_Elements.Add(element)
        End If
    End Sub

    Public Sub Clear() Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationDefinition).Clear
        Me.m_Elements.Clear()
    End Sub

    Public Function Remove(ByVal element As SmartSenseCompilationDefinition) As Boolean Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationDefinition).Remove
        Return Me.m_Elements.Remove(element)
    End Function

    Public Function Contains(ByVal element As SmartSenseCompilationDefinition) As Boolean Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationDefinition).Contains
        Return Me.m_Elements.Contains(element)
    End Function

    Public Sub CopyTo(ByVal array() As SmartSenseCompilationDefinition, ByVal arrayIndex As Integer) Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationDefinition).CopyTo
        Me.m_Elements.CopyTo(array, arrayIndex)
    End Sub

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of SmartSenseCompilationDefinition) Implements System.Collections.Generic.IEnumerable(Of SmartSenseCompilationDefinition).GetEnumerator
        Return Me.m_Elements.GetEnumerator()
    End Function

    Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.m_Elements.GetEnumerator()
    End Function
#End Region

#Region "Public Properties"
    Public ReadOnly Property Count() As Integer Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationDefinition).Count
        Get
            Return Me.m_Elements.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.Generic.ICollection(Of SmartSenseCompilationDefinition).IsReadOnly
        Get
            Return False
        End Get
    End Property
#End Region

End Class

''' <summary>
''' Immutable after construction: both fields are set only in New and exposed through read-only
''' properties.
''' </summary>
<ObjectXmlWriter(GetType(SmartSenseCompilationDefinitionXmlWriter))>
Public Class SmartSenseCompilationDefinition
    Implements Braretix.Shared.ObjectWrite.IWritableObject

#Region "Members"
    Private m_Name As String
    Private m_Value As String
#End Region

#Region "Properties"
    Public ReadOnly Property Name As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property Value As String
        Get
            Return m_Value
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Neither argument is checked, so Nothing or repeated names are stored as given.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal value As String)
        m_Name = name
        m_Value = value
    End Sub
End Class

''' <summary>
''' Relies entirely on the shared generic collection writer to emit each definition.
''' </summary>
Public Class SmartSenseCompilationDefinitionCollectionXmlWriter
    Inherits Braretix.Shared.ObjectWrite.Xml.GenericCollectionXmlWriter(Of SmartSenseCompilationDefinition)

End Class
End Namespace
