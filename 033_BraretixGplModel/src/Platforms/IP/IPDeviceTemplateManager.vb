' Loads the IP device templates from the embedded "IPDeviceTemplates.xml" resource of the
' executing assembly into one lazily created shared instance. It then drops device-type templates
' whose model type is not in a shared supported list; default templates are kept. A shared
' keyword/value map is consulted before the base class when variable values are resolved. Each
' template gets extra named component types registered. Component nodes with no registered name
' become file components when they carry a filePath attribute.
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Shared.Xml

Namespace Platforms.IP
	''' <summary>
	''' Class responsible to load all device templates for Ethernet Controller or wired network's device
	''' </summary>
	''' <remarks></remarks>
    Public NotInheritable Class IPDeviceTemplateManager
        Inherits DeviceTemplateManager
        Private Shared _Instance As IPDeviceTemplateManager
        ''' <summary>
        ''' Shared by every caller; entries added through RegisterVariable take priority over the
        ''' base class lookup in GetVariableValue.
        ''' </summary>
        Private Shared _OdmInfo As New Dictionary(Of String, String)
        Private Shared _SupportedModelTypes As New List(Of String)

        Private Sub New()
            MyBase.ReadDeviceTemplatesFromResource(System.Reflection.Assembly.GetExecutingAssembly(), "IPDeviceTemplates.xml")
            ' Filtering happens here and in ReloadTemplates, so SetListOfSupportedModelTypes must be
            ' called before the first access to Instance or a reload to have any effect.
            RemoveUnsupportedModelTypes()
        End Sub
        Public Shared ReadOnly Property Instance As IPDeviceTemplateManager
            Get
                ' The first access builds the instance, which loads and filters the templates at
                ' that moment.
                If _Instance Is Nothing Then
                    _Instance = New IPDeviceTemplateManager()
                End If
                Return _Instance
            End Get
        End Property

        Public Shared ReadOnly Property SupportedModelTypes As List(Of String)
            Get
                Return _SupportedModelTypes
            End Get
        End Property

        Public Shared Sub RegisterVariable(keyword As String, value As String)
            ' Removing then adding makes a repeated keyword overwrite its value, where Add alone
            ' would throw on a duplicate key.
            If _OdmInfo.ContainsKey(keyword) Then
                _OdmInfo.Remove(keyword)
            End If

            _OdmInfo.Add(keyword, value)
        End Sub

        Protected Overrides Function GetVariableValue(keyword As String, defaultValue As String) As String
            Dim result As String = Nothing
            ' A registered keyword always wins; defaultValue only matters when the base class
            ' resolves the keyword.
            If _OdmInfo.TryGetValue(keyword, result) Then
                Return result
            End If

            Return MyBase.GetVariableValue(keyword, defaultValue)
        End Function

        Public Shared Sub SetListOfSupportedModelTypes(supportedModelTypes As List(Of String))
            ' Nothing is ignored and the previous list stays; otherwise the caller's list object
            ' itself is stored, so later edits to it affect the next filtering.
            If supportedModelTypes IsNot Nothing Then
                _SupportedModelTypes = supportedModelTypes
            End If
        End Sub

        Public Sub RemoveUnsupportedModelTypes()
            Dim templatesToBeRemovedList As New List(Of DeviceTemplate)
            ' A null or empty supported list disables filtering, so every template is kept.
            If Not SupportedModelTypes Is Nothing AndAlso SupportedModelTypes.Count > 0 Then
                For Each deviceTemplate In Me.DeviceTemplates
                    ' Example: with supported {"A"}, a non-default Device template of model "B" is
                    ' removed, while a default "B" template or a non-Device one is kept.
                    If Not SupportedModelTypes.Contains(deviceTemplate.ModelType) AndAlso Not deviceTemplate.IsDefault AndAlso deviceTemplate.Type = DeviceTemplateType.Device Then
                        templatesToBeRemovedList.Add(deviceTemplate)
                    End If
                Next
            End If
            ' Removal runs after the enumeration of DeviceTemplates has finished, not inside it.
            For Each templateToBeRemoved In templatesToBeRemovedList
                MyBase.RemoveTemplate(templateToBeRemoved)
            Next
        End Sub

        ''' <summary>
        ''' Register all components which can be added to a template node
        ''' </summary>
        ''' <param name="template"></param>
        ''' <remarks></remarks>
        Protected Overrides Sub RegisterTemplateComponents(template As DeviceTemplate)
            template.RegisterComponentForName("requirements", GetType(RequirementsComponent))
            template.RegisterComponentForName("bacnetiomodule", GetType(IPIOModuleComponent))
            template.RegisterComponentForName("deviceinformation", GetType(DeviceInformationComponent))
            ' The IP-specific names are registered before the base class registrations run.
            MyBase.RegisterTemplateComponents(template)
        End Sub

        Public Overloads Sub ReloadTemplates()
            ' Repeats the constructor's load-then-filter sequence, so any supported list set since
            ' then takes effect.
            MyBase.ReadDeviceTemplatesFromResource(System.Reflection.Assembly.GetExecutingAssembly(), "IPDeviceTemplates.xml")
            RemoveUnsupportedModelTypes()
        End Sub

        ''' <summary>
        ''' Determine the subtype associated to an unknown component node
        ''' </summary>
        ''' <param name="componentNode"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetGenericTypeForUnknownComponentNode(componentNode As System.Xml.XmlNode) As Type
            ' A missing attribute yields the empty default, which selects the generic component
            ' type.
            Dim fichierPath As String = XmlTools.GetAttributeValue("filePath", componentNode, String.Empty)
            If Not String.IsNullOrEmpty(fichierPath) Then
                Return GetType(DeviceFileComponent)
            End If

            Return GetType(DeviceTemplateComponent)
        End Function

        Public Overrides ReadOnly Property SupportedPlatformType() As Type
            Get
                Return GetType(IPPlatform)
            End Get
        End Property
    End Class
End Namespace
