' Groups two Boolean flags, one for the low limit and one for the high limit, under one component
' and converts them to and from comma-separated text. InitializeProperties registers the flags by
' name so the typed accessors can fetch them. The text methods read and write the flags in
' low-then-high order.
Imports  System.Runtime.Serialization

Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.Common

Namespace Configuration.IP
	<Serializable> Public Class BacnetIPLimitsProperty
		Inherits Component
#Region " Properties "

		<OperationalAttribute(False, PropertyOperationState.None)> _
		<XmlVisible(False)> _
		Public Overrides ReadOnly Property Name() As GenericProperty(Of String)
			Get
				Return MyBase.Name
			End Get
		End Property

		<System.ComponentModel.DisplayName("High limit")> _
		Public ReadOnly Property HighLimit() As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("HighLimit"), GenericProperty(Of Boolean))
			End Get
		End Property

		<System.ComponentModel.DisplayName("Low limit")> _
		Public ReadOnly Property LowLimit() As GenericProperty(Of Boolean)
			Get
				Return DirectCast(Properties("LowLimit"), GenericProperty(Of Boolean))
			End Get
		End Property

#End Region
#Region " Construction "
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal name As String)
			MyBase.New(name)
		End Sub
		Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub
#End Region
#Region " Base class override - Construction "
		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()

			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "HighLimit"))
			MyBase.AddProperty(New GenericProperty(Of Boolean)(Me, "LowLimit"))
		End Sub
#End Region
#Region " Specific methods "
		Public Function GetValuesAsBitString() As String
			' Low comes first: LowLimit False and HighLimit True give "False,True", the order
			' SetValuesFromBitString expects.
			Return String.Empty & LowLimit.Value.ToString() & "," & HighLimit.Value.ToString()
		End Function

		Public Sub SetValuesFromBitString(ByVal value As String)
			Dim parts() As String = value.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)

			' Input that does not have exactly two non-empty parts, such as "True" or
			' "True,False,True", is ignored. A part other than True or False in any case makes
			' Convert.ToBoolean throw FormatException; if only the second part is bad, LowLimit
			' has already been set.
			If parts.Length = 2 Then
				LowLimit.FastSetValue(Convert.ToBoolean(parts(0)))
				HighLimit.FastSetValue(Convert.ToBoolean(parts(1)))
				Save()
			End If
		End Sub
#End Region
	End Class
End Namespace
