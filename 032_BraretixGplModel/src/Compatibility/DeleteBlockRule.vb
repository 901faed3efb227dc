Imports System.Xml
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Xml

Namespace Compatibility
''' <summary>
''' Removes every shape of the configured type that passes the rule's condition.
''' </summary>
Public Class DeleteBlockRule

	Inherits ProjectConversionRule

	Private m_Type As Type

	''' <summary>
	''' Get/set the searched type.
	''' </summary>
	Public Property Type As Type
		Get
			Return m_Type
		End Get
		Set(ByVal value As Type)
			m_Type = value
		End Set
	End Property

	''' <summary>
	''' Create a new instance of the <see cref="DeleteBlockRule">DeleteBlockRule</see> class.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Create a new instance of the <see cref="DeleteBlockRule">DeleteBlockRule</see> class.
	''' </summary>
	''' <param name="xmlNode">The <see cref="XmlNode">XmlNode</see> from which information will be loaded.</param>
	Public Sub New(ByVal xmlNode As XmlNode)
		MyBase.New(xmlNode)

		Dim typeName As String = XmlTools.GetAttributeValue("type", xmlNode)
		' A leading dot makes the type name relative to the blocks namespace.
		If typeName.StartsWith(".") Then
			typeName = "Braretix.Gpl.Model.Shapes.Blocks" & typeName
		End If
		m_Type = System.Type.GetType(typeName)
	End Sub

	Protected Overrides Function InternalRun(ByVal project As Project, ByVal platform As Platforms.Platform, ByVal parentOutput As ConversionRuleOutput) As ConversionRuleOutput
		For Each shape As Shape In project.GetShapesOfType(m_Type)
			If EvaluateConditionOnObject(shape) Then
				shape.Remove()
			End If
		Next

		Return New BlockConversionRuleOutput(Me, parentOutput)
	End Function

End Class
End Namespace
