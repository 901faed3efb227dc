Imports System.Reflection
Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Xml

Namespace Compatibility
''' <summary>
''' Replaces the Format of block output ports with a new NewFormatType instance built from the
''' paramN attributes. An empty Name means all output ports of each block.
''' </summary>
Public Class ChangePortFormatRule
	Inherits ProjectConversionRule

	Private m_Name As String
	Public Property Name() As String
		Get
			Return m_Name
		End Get
		Set(ByVal value As String)
			m_Name = value
		End Set
	End Property

	Private m_NewFormatType As Type
	Public Property NewFormatType() As Type
		Get
			Return m_NewFormatType
		End Get
		Set(ByVal value As Type)
			m_NewFormatType = value
		End Set
	End Property

	Private m_ConstructorParameters As New List(Of Object)
	Public ReadOnly Property ConstructorParameters() As List(Of Object)
		Get
			Return m_ConstructorParameters
		End Get
	End Property

	Private m_ConstructorToUse As ConstructorInfo

	Public Sub New()

	End Sub

	Public Sub New(xmlNode As Xml.XmlNode)
		MyBase.New(xmlNode)

		m_Name = XmlTools.GetattributeValue("name", xmlNode)

		Dim tmpType As String = XmlTools.GetattributeValue("type", xmlNode)
		If tmpType.StartsWith(".") Then
			tmpType = "Braretix.Gpl.Model.Shapes.Blocks" & tmpType
		End If
		m_NewFormatType = Type.GetType(tmpType)

		' Find the target each new constructor parameters (param1, param2, ...)
		BuildParametersFromXmlNode(xmlNode)
	End Sub

	''' <summary>
	''' Reads param1, param2, ... in order and stops at the first missing index, so a gap ends the
	''' list: param1 and param3 gives one parameter. The default value only marks a missing
	''' attribute.
	''' </summary>
	Private Sub BuildParametersFromXmlNode(xmlNode As Xml.XmlNode)
		Dim nodeIdx As Integer = 1
		Dim paramFound As Boolean
		Dim params As New List(Of String)

		Do
			Dim paramValue As String = XmlTools.GetAttributeValue("param" & nodeIdx, xmlNode, "¤¤¤")
			paramFound = (paramValue <> "¤¤¤")

			If paramFound Then
				params.Add(paramValue)
				nodeIdx += 1
			End If
		Loop While paramFound

		' Loop on constructors to find the one that match our needs.
		' We only try with constructor that only take primitive values as parameters, and that have the same number of params.
		For Each ctor As ConstructorInfo In m_NewFormatType.GetConstructors()
			Dim ctorParams() As ParameterInfo = ctor.GetParameters()

			' Check that all parameters are primitives/string
			Dim isGoodCtor As Boolean = True
			' Only constructors whose parameters are all value types or String qualify, and the
			' first one with a matching count is used. Values are converted with the invariant
			' culture, so "1.5" becomes Double 1.5 on any system locale, and a failed conversion
			' throws while loading.
			For Each parameter In ctorParams
				If Not parameter.ParameterType.IsValueType AndAlso parameter.ParameterType IsNot GetType(String) Then
					isGoodCtor = False
					Exit For
				End If
			Next

			' Check parameter count
			If isGoodCtor AndAlso ctorParams.Length = params.Count Then
				' We found it! Add parameters
				For i As Integer = 0 To ctorParams.Length - 1
					m_ConstructorParameters.Add(Convert.ChangeType(params(i), ctorParams(i).ParameterType, System.Globalization.CultureInfo.InvariantCulture))
				Next

				' Set the target ctor
				m_ConstructorToUse = ctor

				Exit For
			End If
		Next
	End Sub

	Protected Overrides Function InternalRun(project As Project, platform As Platforms.Platform, parentOutput As ConversionRuleOutput) As ConversionRuleOutput
		' If we did not find the target ctor, look for one that matches the types of the constructor parameters.
		If m_ConstructorToUse Is Nothing Then
			Dim ctorParamType As New List(Of Type)
			For Each param In m_ConstructorParameters
				ctorParamType.Add(param.GetType())
			Next

			' This is reached only when no constructor matched at load time, in which case no
			' parameters were collected. It therefore looks up the public parameterless
			' constructor.
			m_ConstructorToUse = m_NewFormatType.GetConstructor(ctorParamType.ToArray())
		End If

		' Verify if parent output is an IObjectPairsProvider
		If TypeOf parentOutput Is IObjectPairsProvider Then
			' Yes, loop on all objects given by the conditions
			For Each pair As KeyValuePair(Of Object, Object) In DirectCast(parentOutput, IObjectPairsProvider).GetObjectPairs()
				' Pair values that are not Blocks are ignored.
				If TypeOf pair.Value Is Block Then
					ConvertBlock(CType(pair.Value, Block))
				End If
			Next
		Else
			' Get all block from the project
			Dim blocks As List(Of Shape) = project.GetShapesOfType(GetType(Block))

			For Each block As Block In blocks
				ConvertBlock(block)
			Next
		End If

		Return New ConversionRuleOutput(Me, parentOutput)
	End Function

	Private Sub ConvertBlock(block As Block)
		If String.IsNullOrEmpty(Name) Then
			For Each output As IOutputPort In block.OutputPorts
				ConvertOutput(output)
			Next
		Else
			ConvertOutput(CType(block.OutputPorts(Name), IOutputPort))
		End If
	End Sub

	Private Sub ConvertOutput(output As IOutputPort)
		' Nothing ports are skipped. Each converted port gets its own newly constructed format
		' object.
		If output IsNot Nothing Then
			If EvaluateConditionOnObject(output) Then
				' Create the new format object
				Dim newFormat As PortFormat = m_ConstructorToUse.Invoke(m_ConstructorParameters.ToArray())

				' Set the new format
				output.Format = newFormat
			End If
		End If
	End Sub
End Class
End Namespace
