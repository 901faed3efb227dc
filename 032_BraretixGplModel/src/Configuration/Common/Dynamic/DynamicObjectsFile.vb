' A dynamic configuration element that carries one code snippet property. The property is
' registered in InitializeProperties, and resource lookups by type and index are forwarded through
' it.
Namespace Configuration.Common.Dynamic
	<Serializable()> _
	Public Class DynamicObjectsFile
		Inherits DynamicConfigObject

		<ComponentModel.Browsable(False)> Public ReadOnly Property Snippet() As [Shared].Properties.GenericProperty(Of CodeLibrary.CodeSnippetPlaceHolder)
			Get
				' Looks the property up by the name registered in InitializeProperties; the CType
				' cast fails if the stored property has another type.
				Return CType(Me.Properties("Snippet"), [Shared].Properties.GenericProperty(Of CodeLibrary.CodeSnippetPlaceHolder))
			End Get
		End Property

		Public Sub New()
			MyBase.New()
		End Sub

		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		Protected Overrides Sub InitializeProperties()
			MyBase.InitializeProperties()
			Me.AddProperty(New [Shared].Properties.GenericProperty(Of CodeLibrary.CodeSnippetPlaceHolder)(Me, "Snippet"))
		End Sub

		Public Function GetResource(ByVal type As Type, ByVal index As Integer) As ResourceUsageInfo
			' Returns Nothing when no Snippet property exists or it holds no value. Otherwise the
			' lookup goes to the snippet's resources.
			If Me.Snippet Is Nothing OrElse Me.Snippet.Value Is Nothing Then
				Return Nothing
			End If

			' Type and index are passed through unchanged to the snippet's resource collection.
			Return Me.Snippet.Value.Resources.GetResource(type, index)
		End Function
	End Class
End Namespace
