' Base binding rule, serialized as a "Rule" element, that records which variable it applies to.
' The inherited Name is hidden from browsing and XML output. VariableName is marked read-only for
' editors and is changed only through SetVariableNameValue, which briefly lifts that mark.
Imports System.ComponentModel
Imports Braretix.Shared.Properties
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace Configuration.Variables
    <Serializable(), XmlElementName("Rule")> _
    Public Class VariableBindingRule

        Inherits Braretix.Shared.Properties.Component

        <Browsable(False), XmlVisible(False)> _
        Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property


        <DisplayName("Variable"), ReadOnlyProperty(True)> _
        Public ReadOnly Property VariableName() As GenericProperty(Of String)
            Get
                Return DirectCast(Me.Properties("VariableName"), GenericProperty(Of String))
            End Get
        End Property


        Public Sub New()
            MyBase.New()
        End Sub

#Region "Serialization"

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' VariableName starts empty, so a rule made with the parameterless constructor matches
            ' no variable until a name is set.
            MyBase.AddProperty(New GenericProperty(Of String)(Me, "VariableName", String.Empty))
            Save()
        End Sub

        ''' <summary>
        ''' The read-only attribute is removed before writing and added back afterwards. This lets
        ''' code set the name while the property still shows as read-only; nothing happens if the
        ''' property is missing.
        ''' </summary>
        Public Sub SetVariableNameValue(variableNameValue As String)
            If VariableName IsNot Nothing Then
                VariableName.RemoveAttribute(Of ReadOnlyPropertyAttribute)()
                VariableName.Value = variableNameValue
                VariableName.AddAttribute(New ReadOnlyPropertyAttribute(True))
            End If
        End Sub


    End Class
End Namespace
