Imports Braretix.Shared.Xml
Imports Braretix.Shared.Tools
Imports System.Reflection

Namespace Compatibility
''' <summary>
''' Calls the method Name, either as a public shared method on ObjectType or as a public instance
''' method on a target object. With parent pairs, it runs once per pair whose value passes the
''' condition; otherwise it runs once for the project.
''' </summary>
Public Class CallMethodRule
	Inherits ProjectConversionRule

	Private Const MemberMethodBindingFlags As Integer = BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Instance
	Private Const SharedMethodBindingFlags As Integer = BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static

	Private m_Name As String
	Public Property Name() As String
		Get
			Return m_Name
		End Get
		Set(ByVal value As String)
			m_Name = value
		End Set
	End Property

	Private m_ObjectPath As String
	Public Property ObjectPath() As String
		Get
			Return m_ObjectPath
		End Get
		Set(ByVal value As String)
			m_ObjectPath = value
		End Set
	End Property

	Private m_ObjectType As Type
	Public Property ObjectType() As Type
		Get
			Return m_ObjectType
		End Get
		Set(ByVal value As Type)
			m_ObjectType = value
		End Set
	End Property

	Private m_Params As String

	''' <summary>
	''' Holds the names that "params" can refer to: "pairLeft" and "pairRight" in pair mode,
	''' "project" otherwise. Entries are never removed, so a value set by an earlier run stays
	''' resolvable.
	''' </summary>
	Private m_AvailableParams As New Dictionary(Of String, Object)

	Public Sub New()

	End Sub

	Public Sub New(xmlNode As Xml.XmlNode)
		MyBase.New(xmlNode)

		m_Name = XmlTools.GetattributeValue("name", xmlNode)
		m_ObjectPath = XmlTools.GetattributeValue("on", xmlNode)
		m_Params = XmlTools.GetattributeValue("params", xmlNode)

		Dim tmpType As String = XmlTools.GetattributeValue("type", xmlNode)
		If Not String.IsNullOrEmpty(tmpType) Then
			' An unresolved type name leaves ObjectType Nothing, so the call is made on instances
			' instead.
			m_ObjectType = Type.GetType(tmpType)
		End If
	End Sub

	Protected Overrides Function InternalRun(project As Project, platform As Platforms.Platform, parentOutput As ConversionRuleOutput) As ConversionRuleOutput
		If TypeOf parentOutput Is IObjectPairsProvider Then
			For Each pair As KeyValuePair(Of Object, Object) In DirectCast(parentOutput, IObjectPairsProvider).GetObjectPairs()
				If EvaluateConditionOnObject(pair.Value) Then
					m_AvailableParams("pairLeft") = pair.Key
					m_AvailableParams("pairRight") = pair.Value

					' Are we executing a method on a type or on instances?
					If m_ObjectType IsNot Nothing Then
						' Type
						RunMethodOnType(m_ObjectType)
					Else
						' Instance
						RunMethodOnObject(pair.Value)
					End If
				End If
			Next
		Else
			m_AvailableParams("project") = project

			' Are we executing a method on a type or on instances?
			If m_ObjectType IsNot Nothing Then
				' Type
				RunMethodOnType(m_ObjectType)
			Else
				' Instance
				RunMethodOnObject(project)
			End If
		End If

		Return New ConversionRuleOutput(Me, ParentOutput)
	End Function

	Private Sub RunMethodOnObject(targetObject As Object)
		' If an object path is given, resolve the target object from it
		If Not String.IsNullOrEmpty(m_ObjectPath) Then
			' If the query yields Nothing, the GetType call below throws a NullReferenceException.
			targetObject = ObjectTools.GetObjectFromQuery(targetObject, m_ObjectPath)
		End If

		' Get the call parameters
		Dim params() As Object = BuildMethodParameters()

		' look for the method
		Dim method As MethodInfo = FindMethod(targetObject.GetType(), MemberMethodBindingFlags, params)

		' Can we call the method
		If method Is Nothing Then
			Throw New Exception(String.Format("Unable to find method '{0}' on object '{1}'.", m_Name, targetObject))
		End If

		' Execute the method
		method.Invoke(targetObject, params)
	End Sub

	Private Sub RunMethodOnType(targetType As Type)
		' Get the call parameters
		Dim params() As Object = BuildMethodParameters()

		' Look for the method
		Dim method As MethodInfo = FindMethod(targetType, SharedMethodBindingFlags, params)

		' Do we check the result
		If method Is Nothing Then
			Throw New Exception(String.Format("Unable to find method '{0}' on type '{1}'.", m_Name, targetType.FullName))
		End If

		' Execute the method
		method.Invoke(Nothing, params)
	End Sub

	''' <summary>
	''' "params" is a comma-separated list of names such as "pairLeft, project". Each name is
	''' trimmed, and an unknown name throws. When no names are given this returns Nothing rather
	''' than an empty array, and FindMethod treats that as zero parameters.
	''' </summary>
	Private Function BuildMethodParameters() As Object()
		Dim params As New List(Of Object)

		If Not String.IsNullOrEmpty(m_Params) Then
			For Each tmpParam As String In m_Params.Split(","c)
				tmpParam = tmpParam.Trim()

				If Not m_AvailableParams.ContainsKey(tmpParam) Then
					Throw New Exception(String.Format("Unable to resolve call parameter '{0}'.", tmpParam))
				End If

				params.Add(m_AvailableParams(tmpParam))
			Next
		End If

		Return If(params.Count > 0, params.ToArray(), Nothing)
	End Function

	''' <summary>
	''' Returns the first public method with a case-sensitive name match, the same parameter count,
	''' and every argument assignable. A Nothing argument matches only a parameter that is not a
	''' value type. The order of overloads follows GetMethods, which is not guaranteed.
	''' </summary>
	Private Function FindMethod(type As Type, bindingFlags As BindingFlags, params() As Object) As MethodInfo
		Dim methods() As MethodInfo = type.GetMethods(bindingFlags)

		For Each method As MethodInfo In methods
			' If both name and signatures are the same, then we found the method
			If String.Compare(method.Name, m_Name, False) = 0 Then
				' Assume both have the same signature
				Dim sameSignature As Boolean = True

				' Get the informations
				Dim methodParams() As Reflection.ParameterInfo = method.GetParameters()

				' Compare the signatures (Available parameters and method signature)
				If params Is Nothing Then
					If methodParams.Count = 0 Then
						' Both have the same signature
					Else
						' Parameters do not match
						sameSignature = False
					End If
				ElseIf methodParams.Count = params.Count Then
					' Compare each parameters
					For i As Integer = 0 To params.Count - 1
						' Is param nothing?
						If params(i) Is Nothing Then
							' Ok for reference types
							If methodParams(i).ParameterType.IsValueType Then
								sameSignature = False
								Exit For
							End If
						ElseIf Not methodParams(i).ParameterType.IsAssignableFrom(params(i).GetType()) Then
							sameSignature = False
							Exit For
						End If
					Next
				Else
					' Number of parameters are different, consider this as a different signature
					sameSignature = False
				End If

				' Continue to next method if not same signature
				If Not sameSignature Then
					Continue For
				End If

				' Found the method! No need to continue searching.
				Return method
			End If
		Next

		' Found nothing
		Return Nothing
	End Function

End Class
End Namespace
