' Represents one member of a variable enumeration that pairs the inherited Name with a
' single-precision Value. The Value property is registered under the key "Value" in
' InitializeProperties and read back from the Properties collection by that same key, so both
' strings must stay identical.
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Variables

Namespace Configuration.Variables
    <Serializable()> Public Class VariableEnumMember
        Inherits Component

#Region " CONSTRUCTION "
        ''' <summary>
        ''' Builds a member from a name and a number, for example ("High", 2.5) gives Name "High"
        ''' and Value 2.5. The number is assigned to the already registered Value property, and Save
        ''' is called on that property right away.
        ''' </summary>
        Sub New(name As String, value As Single)
            MyBase.New(name)
            Me.Value.Value = value
            Me.Value.Save()
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Deserialization constructor.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " IVariableEnumMember IMPLEMENTATION "

#Region " PROPERTIES "
        <AllowEmptyString(False, True)>
        Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property
        <RangeAttribute(False)>
        Public ReadOnly Property Value() As GenericProperty(Of Single)
            Get
                Return CType(Properties("Value"), GenericProperty(Of Single))
            End Get
        End Property

#End Region

#End Region

#Region " INITIALIZATION "
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Add the member properties
            AddProperty(New GenericProperty(Of Single)(Me, "Value"))
        End Sub


#End Region
    End Class
End Namespace
