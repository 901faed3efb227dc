' Builds REST-style template components from XML: each child element that carries both a method
' and a uri attribute becomes a request entry stored under its name. Shared helpers find a
' component for a resource class through the ComponentName of its
' ResourceConfigurationInfoAttribute, then look up a named request; every miss returns Nothing.
' GetAssociatedResourceType goes the other way, from this component's name back to a resource
' type. FormatParameters fills {key} placeholders in request text, and the IO-module subclass adds
' two settings read from the same node.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Devices
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports System.Reflection
Imports System.Reflection.Assembly
Imports System.Reflection.Emit
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Configuration

Namespace Platforms.IP2.DeviceTemplates

    Public Class DeviceRestComponent
        Inherits DeviceTemplateComponent

        ''' <summary>
        ''' Filled only by the constructor and read by the GetComponentRequest helpers, keyed by
        ''' each request's Name.
        ''' </summary>
        Public ReadOnly Property Requests As New Dictionary(Of String, DeviceRestComponentRequestInfo)



        Public Sub New(node As XmlNode, template As DeviceTemplate)
            MyBase.New(node, template)
            ' read request nodes (with method and uri)
            Dim nodeList As XmlNodeList = node.SelectNodes("child::*[@method and @uri]")

            For Each n As Object In nodeList
                Dim requestInfo = New DeviceRestComponentRequestInfo(DirectCast(n, XmlNode))

                ' The indexer assigns rather than adds, so a later request with the same name
                ' replaces an earlier one instead of throwing.
                Requests(requestInfo.Name) = requestInfo
            Next
        End Sub

        Public Shared Function CanReadFrom(node As XmlNode) As Boolean
            ' Uses the same XPath as the constructor, so this is true exactly when the constructor
            ' would find at least one request.
            Return node.SelectNodes("child::*[@method and @uri]").Count <> 0
        End Function

        Public Shared Function FormatParameters(text As String, parameters As Dictionary(Of String, ComponentFormatParameter)) As String
            Return FormatParameters(text, parameters, False)
        End Function

        ''' <summary>
        ''' Each key is wrapped in braces and every occurrence replaced, key by key in dictionary
        ''' order, on the running string. With usePattern, a non-empty Pattern is used instead of
        ''' Value. Example: "/io/{id}" with id Value "3" gives "/io/3". Null or empty text is
        ''' returned unchanged before the parameters are touched.
        ''' </summary>
        Public Shared Function FormatParameters(text As String, parameters As Dictionary(Of String, ComponentFormatParameter), usePattern As Boolean) As String
            If String.IsNullOrEmpty(text) Then
                Return text
            End If

            Dim s = text

            For Each kvp In parameters
                Dim keyword = "{" & kvp.Key & "}"
                Dim value = kvp.Value.Value
                Dim pattern = kvp.Value.Pattern

                If usePattern AndAlso Not String.IsNullOrEmpty(pattern) Then
                    s = s.Replace(keyword, pattern)
                Else
                    s = s.Replace(keyword, value)
                End If
            Next

            Return s
        End Function

        ''' <summary>
        ''' Adds a leading slash only when one is missing: "io/3" becomes "/io/3", while "/io/3" is
        ''' returned as is.
        ''' </summary>
        Public Shared Function MakeAbsoluteUri(uri As String) As String
            If uri.StartsWith("/") Then
                Return uri
            End If

            Return "/" + uri
        End Function

        Public Shared Function GetComponentFromObject(platform As IP2Platform, obj As Object) As DeviceRestComponent
            Return GetComponentFromObjectType(platform, obj.GetType())
        End Function

        Public Shared Function GetComponentFromObjectType(platform As IP2Platform, objType As Type) As DeviceRestComponent
            ' The inherit flag is True, so the attribute may come from a base class; only the
            ' first instance found is used. A type without the attribute, or with an empty
            ' ComponentName, yields Nothing.
            If objType.IsDefined(GetType(ResourceConfigurationInfoAttribute), True) Then
                Dim ri = DirectCast(objType.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute)

                If Not String.IsNullOrEmpty(ri.ComponentName) Then
                    Return GetComponentFromName(platform, ri.ComponentName)
                End If
            End If

            Return Nothing
        End Function

        Public Shared Function GetComponentFromName(platform As IP2Platform, componentName As String) As DeviceRestComponent
            ' TryCast gives Nothing when the named component exists but is not a
            ' DeviceRestComponent.
            Return TryCast(platform.DeviceTemplate.GetComponent(componentName), DeviceRestComponent)
        End Function

        Public Shared Function GetComponentRequestFromObject(platform As IP2Platform, obj As Object, requestName As String) As DeviceRestComponentRequestInfo
            Dim c = GetComponentFromObjectType(platform, obj.GetType())

            If c Is Nothing Then
                Return Nothing
            End If

            Dim rci As DeviceRestComponentRequestInfo = Nothing

            If Not c.Requests.TryGetValue(requestName, rci) Then
                Return Nothing
            End If

            Return rci
        End Function

        Public Shared Function GetComponentRequestFromObjectType(platform As IP2Platform, objType As Type, requestName As String) As DeviceRestComponentRequestInfo
            Dim c = GetComponentFromObjectType(platform, objType)

            If c Is Nothing Then
                Return Nothing
            End If

            Dim rci As DeviceRestComponentRequestInfo = Nothing

            If Not c.Requests.TryGetValue(requestName, rci) Then
                Return Nothing
            End If

            Return rci
        End Function

        ''' <summary>
        ''' Takes the component name directly instead of resolving it through a resource type's
        ''' attribute.
        ''' </summary>
        Public Shared Function GetComponentRequestFromName(platform As IP2Platform, componentName As String, requestName As String) As DeviceRestComponentRequestInfo
            Dim c = TryCast(platform.DeviceTemplate.GetComponent(componentName), DeviceRestComponent)

            If c Is Nothing Then
                Return Nothing
            End If

            Dim rci As DeviceRestComponentRequestInfo = Nothing

            If Not c.Requests.TryGetValue(requestName, rci) Then
                Return Nothing
            End If

            Return rci
        End Function

        Public Function GetAssociatedResourceType(platform As Platform) As Type
            Dim allTypes = platform.GetAllResourceTypes()

            For Each t In allTypes
                ' Compares ComponentName with this component's Name, ignoring case; the first
                ' matching type in GetAllResourceTypes order wins.
                If t.IsDefined(GetType(ResourceConfigurationInfoAttribute), True) AndAlso String.Equals(DirectCast(t.GetCustomAttributes(GetType(ResourceConfigurationInfoAttribute), True)(0), ResourceConfigurationInfoAttribute).ComponentName, Name, StringComparison.InvariantCultureIgnoreCase) Then
                    Return t
                End If
            Next

            Return Nothing
        End Function
    End Class

    Public Class IP2IOModuleComponent
        Inherits DeviceRestComponent
        Implements IIOModuleComponent

#Region "IIOModuleComponent implementation"
        Private _InternalOnly As Boolean


        Private _InternalModuleId As Integer
        Private ReadOnly Property InternalOnly As Boolean Implements IIOModuleComponent.InternalOnly
            Get
                Return _InternalOnly
            End Get
        End Property


        Private ReadOnly Property InternalModuleId As Integer Implements IIOModuleComponent.InternalModuleId
            Get
                Return _InternalModuleId
            End Get
        End Property


        Private ReadOnly Property HasInternalModule As Boolean Implements IIOModuleComponent.HasInternalModule
            Get
                ' The constructor defaults the id to -1 when the attribute is absent, so only a
                ' positive id counts; zero also means no internal module.
                Return InternalModuleId > 0
            End Get
        End Property
#End Region

        Public Sub New(node As XmlNode, template As DeviceTemplate)
            MyBase.New(node, template)
            ' Compared with the string "true"; a missing attribute falls back to "false", leaving
            ' the flag off.
            _InternalOnly = template.TemplateManager.GetAttributeValue("internalOnly", node, "false") = "true"
            ' Default -1 keeps HasInternalModule false for nodes that do not name an internal
            ' module.
            _InternalModuleId = template.TemplateManager.GetAttributeValue("internalModuleId", node, -1)
        End Sub
    End Class
End Namespace
