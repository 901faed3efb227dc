' Loads the BACnet device templates from the embedded resource "BacnetDeviceTemplates.xml" in the
' executing assembly. It then drops built-in sensor templates whose model type is not in the
' shared supported list. A single shared instance is created on the first read of Instance, and
' only that constructor and ReloadTemplates apply the filter. Keyword values registered through
' RegisterVariable are shared by every caller and take precedence over the base class's variable
' lookup.
Imports System.Reflection
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates

Namespace Platforms.Bacnet
    Public NotInheritable Class BacnetDeviceTemplateManager
        Inherits DeviceTemplateManager
        ''' <summary>
        ''' Created lazily by the Instance getter on its first read and kept for the life of the
        ''' process.
        ''' </summary>
        Private Shared _Instance As BacnetDeviceTemplateManager
        ''' <summary>
        ''' Maps a keyword to its value, shared across all callers. GetVariableValue consults it
        ''' before falling back to the base lookup.
        ''' </summary>
        Private Shared _OdmInfo As New Dictionary(Of String, String)
        ''' <summary>
        ''' An empty list disables filtering entirely, so every template is kept until a non-empty
        ''' list is supplied.
        ''' </summary>
        Private Shared _SupportedModelTypes As New List(Of String)

        Public Shared ReadOnly Property Instance() As BacnetDeviceTemplateManager
            Get
                If _Instance Is Nothing Then
                    _Instance = New BacnetDeviceTemplateManager()
                End If
                Return _Instance
            End Get
        End Property

        Public Shared ReadOnly Property SupportedModelTypes As List(Of String)
            Get
                Return _SupportedModelTypes
            End Get
        End Property

        Public Overrides ReadOnly Property SupportedPlatformType As System.Type
            Get
                Return GetType(BacnetPlatform)
            End Get
        End Property

        ''' <summary>
        ''' Filtering runs here and in ReloadTemplates. SetListOfSupportedModelTypes only affects
        ''' construction if it is called before the first read of Instance.
        ''' </summary>
        Private Sub New()
            Me.ReadDeviceTemplatesFromResource(Assembly.GetExecutingAssembly(), "BacnetDeviceTemplates.xml")
            RemoveUnsupportedModelTypes()
        End Sub

        Public Shared Sub RegisterVariable(ByVal keyword As String, ByVal value As String)
            ' Removing first makes a repeat registration replace the value, because Dictionary.Add
            ' throws on a duplicate key. For example, registering "k"="1" and then "k"="2" leaves
            ' "2".
            If _OdmInfo.ContainsKey(keyword) Then
                _OdmInfo.Remove(keyword)
            End If
            _OdmInfo.Add(keyword, value)
        End Sub

        Protected Overrides Function GetVariableValue(ByVal keyword As String, ByVal defaultValue As String) As String
            Dim result As String = Nothing
            ' A registered keyword wins even if its stored value is Nothing. Only unregistered
            ' keywords reach the base lookup with the caller's default.
            If _OdmInfo.TryGetValue(keyword, result) = False Then
                Return MyBase.GetVariableValue(keyword, defaultValue)
            End If

            Return result
        End Function

        Public Shared Sub SetListOfSupportedModelTypes(ByVal supportedModelTypes As List(Of String))
            ' Nothing is ignored and the previous list stays. The list is kept by reference, so
            ' later changes the caller makes to it affect the next filtering pass.
            If supportedModelTypes IsNot Nothing Then
                _SupportedModelTypes = supportedModelTypes
            End If
        End Sub

        Public Sub RemoveUnsupportedModelTypes()
            Dim templateToRemoveList As New List(Of DeviceTemplate)
            ' With no supported types, nothing is collected and the removal loop below does
            ' nothing.
            If SupportedModelTypes IsNot Nothing AndAlso SupportedModelTypes.Count > 0 Then
                For Each template As DeviceTemplate In DeviceTemplates
                    ' A template is removed only when all three hold. Example: a non-default
                    ' built-in sensor template with model "X" and a list {"A"} is removed; the
                    ' same template marked default, or one of another device type, is kept.
                    If Not SupportedModelTypes.Contains(template.ModelType) AndAlso Not template.IsDefault AndAlso template.Type = Common.DeviceType.Built_in_Sensor Then
                        templateToRemoveList.Add(template)
                    End If
                Next
            End If

            ' Removal is deferred until after the scan so that DeviceTemplates is not modified
            ' while it is being enumerated.
            For Each template As DeviceTemplate In templateToRemoveList
                RemoveTemplate(template)
            Next
        End Sub

        Protected Overrides Sub RegisterTemplateComponents(ByVal template As DeviceTemplate)
            ' Binds each component name to the class registered for it on the template; these nine
            ' names are the ones this platform supports.
            template.RegisterComponentForName("hardwareinput", GetType(HardwareInputComponent))
            template.RegisterComponentForName("hardwareoutput", GetType(HardwareOutputComponent))
            template.RegisterComponentForName("memorymap", GetType(MemoryMapComponent))
            template.RegisterComponentForName("firmwareupgrade", GetType(FirmwareUpgradeComponent))
            template.RegisterComponentForName("requirements", GetType(RequirementsComponent))
            template.RegisterComponentForName("extendedio", GetType(ExtendedIOComponent))
            template.RegisterComponentForName("deviceinformation", GetType(DeviceInformationComponent))
            template.RegisterComponentForName("calendar", GetType(CalendarComponent))
            template.RegisterComponentForName("schedule", GetType(ScheduleComponent))
        End Sub

        ''' <summary>
        ''' Like the constructor, this also calls RemoveUnsupportedModelTypes.
        ''' </summary>
        Public Sub ReloadTemplates()
            Me.ReadDeviceTemplatesFromResource(Assembly.GetExecutingAssembly(), "BacnetDeviceTemplates.xml")
            RemoveUnsupportedModelTypes()
        End Sub
    End Class
End Namespace
