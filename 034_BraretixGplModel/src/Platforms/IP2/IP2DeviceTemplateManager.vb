Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Shared.Xml
Imports System.IO
Imports System.Reflection
Imports System.Security
Imports System.Xml

Namespace Platforms.IP2
    ''' <summary>
    ''' Singleton holding the IP2 device templates read from the embedded resource.
    ''' </summary>
    Public NotInheritable Class IP2DeviceTemplateManager
        Inherits DeviceTemplateManager

        ''' <summary>
        ''' Templates must be loaded before filtering. The filter uses SupportedModelTypes as it
        ''' stands when Instance is first read, so SetListOfSupportedModelTypes must be called
        ''' before that.
        ''' </summary>
        Private Sub New()
            ' read device templates from resource
            ReadDeviceTemplatesFromResource(System.Reflection.Assembly.GetExecutingAssembly(), "IP2DeviceTemplates.xml")

            ' remove unsupported device templates based on supported ODM Model Types
            RemoveUnsupportedModelTypes()
        End Sub

#Region "IP2 Custom Variables - ODM info"
        ''' <summary>
        ''' Shared across all instances. The entry is removed first because Dictionary.Add throws on
        ''' a duplicate key.
        ''' </summary>
        Public Shared Sub RegisterVariable(keyword As String, value As String)
            ' remove entry if already present
            If _OdmInfo.ContainsKey(keyword) Then
                _OdmInfo.Remove(keyword)
            End If

            ' add entry
            _OdmInfo.Add(keyword, value)
        End Sub

        ''' <summary>
        ''' ODM variables override base values for the same keyword.
        ''' </summary>
        Protected Overrides Function GetVariableValue(keyword As String, defaultValue As String) As String
            Dim value = CStr(Nothing)

            If _OdmInfo.TryGetValue(keyword, value) Then
                Return value
            End If

            ' if not a defined ODM variable, call base class
            Return MyBase.GetVariableValue(keyword, defaultValue)
        End Function

        Private Shared _OdmInfo As New Dictionary(Of String, String)

#End Region

#Region "IP2 Model Types"
        ''' <summary>
        ''' Sets the list of supported ModelTypes based on what is enabled in the associated device info file.
        ''' </summary>
        ''' <param name="supportedModelTypes">Supported model types, usually retrieved from the device info/bootstrap config file</param>
        Public Shared Sub SetListOfSupportedModelTypes(supportedModelTypes As List(Of String))
            ' Nothing is ignored and the previous list stays. The list is kept by reference, so
            ' later changes by the caller affect filtering.
            If supportedModelTypes IsNot Nothing Then
                _SupportedModelTypes = supportedModelTypes
            End If
        End Sub

        ''' <summary>
        ''' Removes all ModelTypes that are part of the ODM Bootstrap info, but are not part of the ones enabled in the associated device info file.
        ''' </summary>
        Public Sub RemoveUnsupportedModelTypes()
            ' A missing or empty list keeps every template.
            Dim toBeRemoved As New List(Of DeviceTemplate)
            ' if no info is retrieved, do not act on list of model types from xml info
            If SupportedModelTypes IsNot Nothing AndAlso
                SupportedModelTypes.Count > 0 Then
                For Each template As DeviceTemplate In DeviceTemplates
                    ' Only non-default templates of type Default are removed. The match on
                    ' ModelType is ordinal and case-sensitive.
                    If Not SupportedModelTypes.Contains(template.ModelType) AndAlso Not template.IsDefault AndAlso template.Type = DeviceTemplateType.Device Then
                        toBeRemoved.Add(template)
                    End If
                Next
            End If

            ' Templates are removed after enumeration so the collection is not changed while it is
            ' being iterated.
            For Each t As DeviceTemplate In toBeRemoved
                RemoveTemplate(t)
            Next
        End Sub

        Public Shared ReadOnly Property SupportedModelTypes() As List(Of String)
            Get
                Return _SupportedModelTypes
            End Get
        End Property

        Private Shared _SupportedModelTypes As New List(Of String)
#End Region

        Protected Overrides Sub RegisterTemplateComponents(template As DeviceTemplate)
            MyBase.RegisterTemplateComponents(template)

            template.RegisterComponentForName("requirements", GetType(RequirementsComponent))
            template.RegisterComponentForName("bacnetiomodule", GetType(IP2IOModuleComponent))
            template.RegisterComponentForName("deviceinformation", GetType(DeviceInformationComponent))
        End Sub

        Public Shared ReadOnly Property Instance As IP2DeviceTemplateManager
            Get
                If _Instance Is Nothing Then
                    _Instance = New IP2DeviceTemplateManager()
                End If

                Return _Instance
            End Get
        End Property

        ''' <summary>
        ''' Like the constructor, this also calls RemoveUnsupportedModelTypes.
        ''' </summary>
        Public Sub ReloadTemplates()
            ReadDeviceTemplatesFromResource(System.Reflection.Assembly.GetExecutingAssembly(), "IP2DeviceTemplates.xml")

            ' remove unsupported device templates based on supported ODM Model Types
            RemoveUnsupportedModelTypes()
        End Sub

        Public Overrides Function GetGenericTypeForUnknownComponentNode(componentNode As XmlNode) As Type
            ' check for file
            Dim filePath = XmlTools.GetAttributeValue("filePath", componentNode, String.Empty)

            ' filePath takes precedence, so a node with both a file path and requests becomes a
            ' DeviceFileComponent.
            If Not String.IsNullOrEmpty(filePath) Then
                Return GetType(DeviceFileComponent)
            ElseIf DeviceRestComponent.CanReadFrom(componentNode) Then
                Return GetType(DeviceRestComponent)
            End If

            Return MyBase.GetGenericTypeForUnknownComponentNode(componentNode)
        End Function

        Private Shared _Instance As IP2DeviceTemplateManager

        Public Overrides ReadOnly Property SupportedPlatformType As System.Type
            Get
                Return GetType(IP2Platform)
            End Get
        End Property
    End Class
End Namespace
