' Provides the single ShortStack template manager. It loads its device templates from the
' ShortStackDeviceTemplates.xml resource of this assembly, both on construction and on
' ReloadTemplates. Each template is given a fixed set of component names mapped to component
' types. Variable lookups check a shared keyword dictionary, filled by RegisterVariable, before
' falling back to the base lookup, so a registered keyword overrides the base value.
Imports Braretix.Gpl.Model.Platforms.Common.DeviceTemplates
Imports Braretix.Gpl.Model.Platforms.ShortStack.DeviceTemplates
Imports System.Reflection
Imports System.IO

Namespace Platforms.ShortStack

Public NotInheritable Class ShortStackDeviceTemplateManager
    Inherits DeviceTemplateManager

#Region "Constructors"

    ''' <summary>
    ''' The constructor is private, so instances come only from Instance. Templates are read as soon
    ''' as the object is built.
    ''' </summary>
    Private Sub New()
        MyBase.New()
        Me.ReadDeviceTemplatesFromResource(Assembly.GetExecutingAssembly(), "ShortStackDeviceTemplates.xml")
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the Singleton instance.
    ''' </summary>
    ''' <value>The instance.</value>
    Public Shared ReadOnly Property Instance() As ShortStackDeviceTemplateManager
        Get
            ' The instance is created on first access, and every later call returns that same
            ' object.
            If _Instance Is Nothing Then
                _Instance = New ShortStackDeviceTemplateManager()
            End If
            Return (_Instance)
        End Get
    End Property
    ''' <summary>
    ''' Gets the <see cref="Type"/> of platform supported by this manager.
    ''' </summary>
    Public Overrides ReadOnly Property SupportedPlatformType() As Type
        Get
            Return (GetType(ShortStackPlatform))

        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' A registered keyword wins even when its stored value is empty. Only a missing keyword
    ''' reaches the base lookup with defaultValue.
    ''' </summary>
    Protected Overrides Function GetVariableValue(ByVal keyword As String, ByVal defaultValue As String) As String
        Dim result As String
        Dim value As String = Nothing

        If (_OdmInfo.TryGetValue(keyword, value)) Then
            result = value
        Else
            result = MyBase.GetVariableValue(keyword, defaultValue)
        End If

        Return (result)

    End Function
    ''' <summary>
    ''' Maps the lowercase names used in templates to component types. For example, a "memorymap"
    ''' entry resolves to MemoryMapComponent.
    ''' </summary>
    Protected Overrides Sub RegisterTemplateComponents(ByVal template As DeviceTemplate)
        template.RegisterComponentForName("hardwareinput", GetType(HardwareInputComponent))
        template.RegisterComponentForName("hardwareoutput", GetType(HardwareOutputComponent))
        template.RegisterComponentForName("memorymap", GetType(MemoryMapComponent))
        template.RegisterComponentForName("firmwareupgrade", GetType(FirmwareUpgradeComponent))
        template.RegisterComponentForName("requirements", GetType(RequirementsComponent))
        template.RegisterComponentForName("extendedio", GetType(ExtendedIOComponent))
        template.RegisterComponentForName("deviceinformation", GetType(DeviceInformationComponent))
        template.RegisterComponentForName("calendar", GetType(CalendarComponent))
        template.RegisterComponentForName("schedule", GetType(ScheduleComponent))

        ' Common with other platforms
        template.RegisterComponentForName("hardwareinputcommon", GetType(HardwareInputCommonComponent))
        ' These component types are also used by other platforms, but here they are registered
        ' under ShortStack templates.
        template.RegisterComponentForName("hardwareoutputcommon", GetType(HardwareOutputCommonComponent))
        template.RegisterComponentForName("networkvariableinput", GetType(NetworkVariableInputComponent))
        template.RegisterComponentForName("networkvariableoutput", GetType(NetworkVariableOutputComponent))
        template.RegisterComponentForName("setpointconstant", GetType(SetpointConstantComponent))
        template.RegisterComponentForName("spacecomfortcontroller", GetType(SpaceComfortControllerComponent))
        template.RegisterComponentForName("booleanconstant", GetType(BooleanConstantComponent))
        template.RegisterComponentForName("lonmarkprofile", GetType(LonMarkProfileComponent))

    End Sub

    '''<summary>
    ''' Reload templates from file
    '''</summary>

    Public Sub ReloadTemplates()
        ' Reads the same embedded resource as the constructor. What happens to already loaded
        ' templates is decided by ReadDeviceTemplatesFromResource.
        Me.ReadDeviceTemplatesFromResource(Assembly.GetExecutingAssembly(), "ShortStackDeviceTemplates.xml")
    End Sub
#End Region

#Region "Attributes"
    ''' <summary>
    ''' Removing the key before Add turns a repeat registration into a replacement, because
    ''' Dictionary.Add throws on a duplicate key. For example, registering "X" as "1" and then as
    ''' "2" leaves "2".
    ''' </summary>
    Public Shared Sub RegisterVariable(ByVal keyword As String, ByVal value As String)
        If (_OdmInfo.ContainsKey(keyword)) Then
            _OdmInfo.Remove(keyword)
        End If
        _OdmInfo.Add(keyword, value)
    End Sub
    Private Shared _Instance As ShortStackDeviceTemplateManager
    ''' <summary>
    ''' The dictionary is shared by every caller and uses the default string comparer, so keys are
    ''' case-sensitive: "Id" and "id" are separate entries.
    ''' </summary>
    Shared _OdmInfo As New Dictionary(Of String, String)
#End Region
End Class

End Namespace
