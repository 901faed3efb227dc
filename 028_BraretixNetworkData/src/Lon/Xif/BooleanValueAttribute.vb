' Attribute that marks an enum or field as a boolean value: it is linked to the Boolean type,
' shown as a FieldDiscrete, and carries the texts for its false and true states. The shorter
' constructors chain to the fuller ones and supply "False" and "True" as the default texts.
' IsVariable returns True.
Namespace Lon.Xif
    <AttributeUsage((AttributeTargets.Enum + AttributeTargets.Field))>
    Public Class BooleanValueAttribute
        Inherits LinkTypeAttribute

#Region "Constructors"

        Public Sub New(owner As Object, displayname As String, falseValueDescription As String, trueValueDescription As String)
            MyBase.New(owner, displayname, GetType(Boolean))
            Me.FalseValue = falseValueDescription
            Me.TrueValue = trueValueDescription
            ' This runs after LinkTypeAttribute has set FieldEnum, so the assignment replaces it
            ' with FieldDiscrete.
            Me.FieldType = GetType(FieldDiscrete)
        End Sub

        Public Sub New(owner As Object, displayname As String)
            Me.New(owner, displayname, "False", "True")
        End Sub

        Public Sub New(owner As Object, displayname As String, falseValueDescription As String, trueValueDescription As String, defaultvalue As Boolean)
            MyBase.New(owner, displayname, GetType(Boolean), defaultvalue)
            Me.FalseValue = falseValueDescription
            Me.TrueValue = trueValueDescription
            Me.FieldType = GetType(FieldDiscrete)
        End Sub

        Public Sub New(owner As Object, displayname As String, falseValueDescription As String, trueValueDescription As String, defaultvalue As Boolean, usingDescriptionInCode As Boolean)
            Me.New(owner, displayname, falseValueDescription, trueValueDescription, defaultvalue)
            ' Only this overload can clear CodeAsNumeric, which happens when
            ' usingDescriptionInCode is True. Every other constructor leaves the default True.
            Me.CodeAsNumeric = Not usingDescriptionInCode
        End Sub

        Public Sub New(owner As Object, displayname As String, defaultvalue As Boolean)
            Me.New(owner, displayname, "False", "True", defaultvalue)
        End Sub

#End Region

#Region "Properties"

        Public Property CodeAsNumeric As Boolean = True

        Public Property FalseValue As String
        Public Property TrueValue As String

#End Region

#Region " Functions "

        'When it returns true, Networks -> NetworkSegments -> Devices -> Member -> Field
        ' when it returns false, Networks -> NetworkSegments -> Devices -> Device
        Public Overrides Function IsVariable() As Boolean
            Return True
        End Function

#End Region

    End Class
End Namespace
