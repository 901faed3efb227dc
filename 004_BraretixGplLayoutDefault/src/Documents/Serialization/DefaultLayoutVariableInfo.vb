Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Shared.Serialization

Namespace Documents.Serialization

    ''' <summary>
    '''   Represents information for a layout variable (see <see cref="Variable"/>)
    '''   and its bindings.
    ''' </summary>
    <System.Serializable()>
    Public Class DefaultLayoutVariableInfo
        Inherits SerializableObject

        <XmlElementName("Variable")>
        Private ReadOnly m_Variable As Variable

        <XmlElementName("FullName")>
        Private ReadOnly m_FullName As String

        <System.NonSerialized()>
        Private ReadOnly m_Bindings As New List(Of String)()

        ''' <summary>
        '''   Gets the variable.
        ''' </summary>
        Public ReadOnly Property Variable As Variable
            Get
                Return m_Variable
            End Get
        End Property

        ''' <summary>
        '''   Gets the full name of the variable.
        ''' </summary>
        Public ReadOnly Property FullName As String
            Get
                Return m_FullName
            End Get
        End Property

        ''' <summary>
        '''   Gets the variable bindings.
        ''' </summary>
        Public ReadOnly Property Bindings As IEnumerable(Of String)
            Get
                Return m_Bindings
            End Get
        End Property

        ''' <summary>
        '''   Creates a new <see cref="DefaultLayoutVariableInfo"/>.
        ''' </summary>
        ''' <param name="layoutVariable">The layout variable.</param>
        ''' <param name="variableBindings">The variable bindings.</param>
        Public Sub New(layoutVariable As Variable,
                      variableBindings As IEnumerable(Of String))
            m_Variable = layoutVariable
            m_FullName = layoutVariable.FullName.Value
            m_Bindings.AddRange(variableBindings)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                         context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub GetObjectData(info As System.Runtime.Serialization.SerializationInfo,
                                            context As System.Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            If m_Bindings.Count > 0 Then
                info.AddValue("BindingCount", m_Bindings.Count)
                For i As Integer = 0 To m_Bindings.Count - 1
                    info.AddValue("Binding" & i, m_Bindings(i))
                Next
            End If
        End Sub

        Protected Overrides Sub SetObjectData(info As System.Runtime.Serialization.SerializationInfo)
            MyBase.SetObjectData(info)

            m_Bindings.Clear()

            Dim bindingCount As Integer
            If SerializationTools.TryGetElementInSerializationInfo(info, "BindingCount", bindingCount) Then
                For i As Integer = 0 To bindingCount - 1
                    m_Bindings.Add(info.GetString("Binding" & i))
                Next
            End If
        End Sub
    End Class

    ''' <summary>
    '''   Represents a holder object for a list of layout information that can
    '''   be serialized together.
    ''' </summary>
    <System.Serializable()>
    Public Class DefaultLayoutVariableInfoHolder
        Inherits SerializableObject

        <XmlElementName("VariableInfos")>
        Private ReadOnly m_VariableInfos As New List(Of DefaultLayoutVariableInfo)()

        ''' <summary>
        '''   Gets the collection of objects.
        ''' </summary>
        Public ReadOnly Property VariableInfos As IEnumerable(Of DefaultLayoutVariableInfo)
            Get
                Return m_VariableInfos
            End Get
        End Property

        ''' <summary>
        '''   Creates a new <see cref="DefaultLayoutVariableInfoHolder"/>.
        ''' </summary>
        Public Sub New()
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo,
                         context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        '''   Adds information for the specified layout variable to the current
        '''   <see cref="DefaultLayoutVariableInfoHolder" />.
        ''' </summary>
        ''' <param name="layoutVariable">The layout variable.</param>
        ''' <param name="variableBindings">The variable bindings.</param>
        Public Sub AddVariableInfo(layoutVariable As Variable,
                                  variableBindings As IEnumerable(Of String))
            m_VariableInfos.Add(New DefaultLayoutVariableInfo(layoutVariable, variableBindings))
        End Sub
    End Class

End Namespace
