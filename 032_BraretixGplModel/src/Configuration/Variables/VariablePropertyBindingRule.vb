' Binding rule that pairs a variable name with the property path, or semicolon-separated paths,
' that VariableGroupBindingHelper resolves and binds. PropertyPath starts empty. The two-argument
' constructor fills both values, using SetVariableNameValue because VariableName is marked
' read-only.
Imports Braretix.Shared.Properties
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace Configuration.Variables
    <Serializable()> _
    Public Class VariablePropertyBindingRule
        Inherits VariableBindingRule

        <DisplayName("Property path")> _
        Public ReadOnly Property PropertyPath() As GenericProperty(Of String)
            Get
                Return DirectCast(Properties("PropertyPath"), GenericProperty(Of String))
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(variableNameValue As String, propertyPathValue As String)
            ' Chaining to the parameterless constructor first is what creates the VariableName and
            ' PropertyPath properties that the next two lines write to.
            Me.New()

            SetVariableNameValue(variableNameValue)
            PropertyPath.Value = propertyPathValue
        End Sub


#Region "Serialization"

        Protected Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region


        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' An empty PropertyPath splits into no paths, so such a rule creates no bindings.
            MyBase.AddProperty(New GenericProperty(Of String)(Me, "PropertyPath", String.Empty))
            Save()
        End Sub

    End Class

End Namespace
