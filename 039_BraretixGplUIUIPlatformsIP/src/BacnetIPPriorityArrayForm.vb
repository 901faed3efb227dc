' Shows a BACnet object's present value and each command priority slot as editable properties, and
' lets the user read them from the device and write them back. On load, the form reads the state
' texts, PresentValue and PriorityArray once, and keeps them in m_PropertyValuesFromDevice. It
' then builds a Component with one property per CommandPriority, fills it from the read and
' generates the editors from it. Read, Write and OK re-read the values, write then re-read, or
' write then close. Application and Resource must be set before the form loads, since Load uses
' both.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Win
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Runtime
Imports System.ComponentModel
Imports System.Threading
Imports Braretix.Gpl.Model.Configuration.Bacnet.Extensions

Public Class BacnetIPPriorityArrayForm
  Inherits Network.Win.ObjectForm

#Region "Fields"

  Public Const DefaultFormName As String = ""
  Private Const ValuePropertyName As String = "Value"

  Private m_Application As GplApplication
  Private m_Resource As IBacnetObjectInfoProvider
  Private m_FormName As String = DefaultFormName
  Private m_Component As Braretix.Shared.Properties.Component
  ''' <summary>
  ''' Filled only on Load and never refreshed by the buttons; stays Nothing when the device is
  ''' offline or both read attempts fail, in which case the state-text lists fall back to defaults.
  ''' </summary>
  Private m_PropertyValuesFromDevice As Dictionary(Of PropertyIdentifier, Object)


#End Region

#Region "Ctor"

  Public Sub New()

    ' Cet appel est requis par le concepteur.
    InitializeComponent()

    ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

  End Sub

#End Region

#Region "Properties"

  Public Property Application() As GplApplication
    Get
      Return m_Application
    End Get
    Set(value As GplApplication)
      m_Application = value
    End Set
  End Property

  Public Property Resource() As IBacnetObjectInfoProvider
    Get
      Return m_Resource
    End Get
    Set(value As IBacnetObjectInfoProvider)
      m_Resource = value
    End Set
  End Property

  Public Property FormName() As String
    Get
      Return m_FormName
    End Get
    Set(value As String)
      m_FormName = value
    End Set
  End Property

  Friend ReadOnly Property Component As Braretix.Shared.Properties.Component
    Get
      Return m_Component
    End Get
  End Property


#End Region

#Region "Methods"

  ''' <summary>
  ''' CreateComponentToEdit must run before SetValuesToComponents, which looks properties up through
  ''' Component and would find Nothing otherwise.
  ''' </summary>
  Private Sub BacnetObjectSetValueForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    Me.Text = String.Format("{0} {1} Priority Array Values", FormName, Resource.DisplayName)

    btnRead.Image = GplApplication.GetResourceImage("RepeatHS")

    'Read the current device properties value
    m_PropertyValuesFromDevice = ReadValueFromNetwork(GetPropertyIdentifiersToRead())

    CreateComponentToEdit()

    'Set values to Sub Elements
    SetValuesToComponents(m_PropertyValuesFromDevice)

    BuildUI()

  End Sub

  ''' <summary>
  ''' Returns Nothing when the device is offline, or when the read fails and is not recovered. A
  ''' ReadPropertyException gets one retry after reconfiguring the device; any other exception is
  ''' only logged.
  ''' </summary>
  Private Function ReadValueFromNetwork(properties As List(Of PropertyIdentifier)) As Dictionary(Of PropertyIdentifier, Object)

    If Not m_Application.DevicePlatform.DeviceIsOnline Then
      Return Nothing
    End If
    Dim results As Dictionary(Of PropertyIdentifier, Object) = Nothing
    Try
      'Read on the network
      results = BacnetIPObjectPropertyHelper.ReadObjectProperties(Resource, properties.ToArray)
    Catch ex As ReadPropertyException ' One Value has certainly been faulty
      Try
        'Try a new Read after reconfigure object
        Resource.ConfigureDevice(m_Application.DevicePlatform)
        ' Waits one second after reconfiguring before the retry; this blocks the UI thread for
        ' that time.
        Thread.Sleep(1000)
        results = BacnetIPObjectPropertyHelper.ReadObjectProperties(Resource, properties.ToArray)
      Catch exc As Exception
        ErrorManager.LogError(exc)
      End Try
    Catch ex As Exception
      ErrorManager.LogError(ex)
    End Try

    Return results

  End Function

  ''' <summary>
  ''' For a binary object the request is InactiveText, ActiveText, PresentValue, PriorityArray. For
  ''' a multi-state object it is StateText, PresentValue, PriorityArray. Any other type requests
  ''' only PresentValue and PriorityArray.
  ''' </summary>
  Private Function GetPropertyIdentifiersToRead() As List(Of PropertyIdentifier)
    Dim properties As New List(Of PropertyIdentifier)
    Select Case Resource.ObjectType
      Case ObjectType.BinaryInput,
           ObjectType.BinaryOutput,
           ObjectType.BinaryValue
        properties.AddRange({PropertyIdentifier.InactiveText, PropertyIdentifier.ActiveText})
      Case ObjectType.MultiStateInput,
           ObjectType.MultiStateOutput,
           ObjectType.MultiStateValue
        properties.Add(PropertyIdentifier.StateText)
    End Select
    properties.AddRange({PropertyIdentifier.PresentValue, PropertyIdentifier.PriorityArray})

    Return properties
  End Function

#Region "Component Part"

  ''' <summary>
  ''' Each property is a Single keyed by GetDisplayName, so display names must be distinct. Binary
  ''' and multi-state objects get a choice list built from the state texts instead of a free number.
  ''' </summary>
  Private Sub CreateComponentToEdit()
    m_Component = New Braretix.Shared.Properties.Component
    m_Component.Name.AddAttribute(New BrowsableAttribute(False))

    'For each command Priority create property
    For Each value As CommandPriority In [Enum].GetValues(GetType(CommandPriority))
      Dim prop As ObjectProperty
      prop = New GenericProperty(Of Single)(m_Component, GetDisplayName(value))
      Select Case Resource.ObjectType
        Case ObjectType.BinaryInput,
             ObjectType.BinaryOutput,
             ObjectType.BinaryValue
          prop.AddAttribute(New CustomEnumProviderAttribute(Function() GetBinaryMembers()))
        Case ObjectType.MultiStateInput,
             ObjectType.MultiStateOutput,
             ObjectType.MultiStateValue
          prop.AddAttribute(New CustomEnumProviderAttribute(Function() GetMultiStateMembers()))
      End Select
      m_Component.AddProperty(prop)
    Next

    ' MinimumOnOff and the Invalid entry, which is shown as "Present value", can be viewed but not
    ' edited here.
    m_Component.Properties(GetDisplayName(CommandPriority.MinimumOnOff)) _
      .AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))
    m_Component.Properties(GetDisplayName(CommandPriority.Invalid)) _
      .AddAttribute(New OperationalAttribute(False, PropertyOperationState.ReadOnly))

  End Sub

  Private Sub BuildUI()
    Dim builder As New DynamicUIBuilder
    builder.RootControlBackColor = BackColor
    AddHandler builder.EditorCreator.EditorCreated, AddressOf OnEditorCreated
    Dim propBuilder As TablePropertyContainerUIBuilder = builder.PropertyContainerBuilder
    propBuilder.EditorsSpacing = 4
    builder.BuildUI(pnlDynamicUI, m_Component)
    ' Sizes the window to the generated root control plus the button panel.
    ClientSize = New Size(pnlDynamicUI.Controls.Item(0).PreferredSize.Width,
                          pnlDynamicUI.Controls.Item(0).PreferredSize.Height + pnlButtons.Height)
    ' Centres the editors horizontally; for example, a width of 400 and a preferred width of 300
    ' give a left padding of 50.
    pnlBase.Padding = New Padding((Me.Width - pnlDynamicUI.Controls.Item(0).PreferredSize.Width) \ 2, 0, 0, 0)
  End Sub

  Private Sub OnEditorCreated(sender As Object, e As EditorCreatedEventArgs)
    'Set auto write on empty as null value
    'This is needed especially for Present Value of Analog Input Object
    'Because this value empty on device override fault text
    If TypeOf e.Editor Is NumericPropertyEditor Then
      CType(e.Editor, NumericPropertyEditor).WriteEmptyStringAsNull = True
    End If
  End Sub

  Private Function GetBinaryMembers() As List(Of PropertyEnumMember)
    Return GetPropertyEnumMembers(GetBinaryStateTextList(), 0)
  End Function

  Private Function GetMultiStateMembers() As List(Of PropertyEnumMember)
    Return GetPropertyEnumMembers(GetMultiStatesStateTextList(), 1)
  End Function

  ''' <summary>
  ''' The list always starts with a NaN member labelled "Null". States follow, numbered from
  ''' startIndex. Binary uses 0, giving 0 and 1 for inactive and active. Multi-state uses 1, so
  ''' texts {"Off","Auto","On"} map to 1, 2 and 3.
  ''' </summary>
  Private Function GetPropertyEnumMembers(states As List(Of String), startIndex As Integer) As List(Of PropertyEnumMember)
    Dim members As New List(Of PropertyEnumMember)(
      {
      New PropertyEnumMember(Double.NaN, "Null")
      }
      )
    For index As Integer = 0 To states.Count - 1
      members.Add(
        New PropertyEnumMember(index + startIndex, states(index))
        )
    Next
    Return members
  End Function

  ''' <summary>
  ''' The Invalid member is renamed "Present value". Other members use their DescriptionAttribute
  ''' text if present, else the enum name.
  ''' </summary>
  Private Function GetDisplayName(value As CommandPriority) As String
    If value = CommandPriority.Invalid Then
      Return "Present value"
    End If
    Dim fi = value.GetType().GetField(value.ToString())
    If fi Is Nothing Then
      Return value.ToString()
    End If
    Dim attributes = DirectCast(Attribute.GetCustomAttribute(fi, GetType(DescriptionAttribute)), DescriptionAttribute)
    Return If(attributes IsNot Nothing, attributes.Description, value.ToString())
  End Function

#End Region

#End Region

  Private Sub btnRead_Click(sender As Object, e As EventArgs) Handles btnRead.Click
    ' When the base form reports an error, nothing is read.
    If IsInError Then
      Exit Sub
    End If
    SetValuesToComponents(ReadValueFromNetwork({PropertyIdentifier.PresentValue, PropertyIdentifier.PriorityArray}.ToList))
  End Sub

  Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
    DialogResult = DialogResult.Cancel
    Close()
  End Sub

  Private Sub btnWrite_Click(sender As Object, e As EventArgs) Handles btnWrite.Click
    If IsInError Then
      Exit Sub
    End If
    WriteValueToNetwork()
    ' Re-reading after the write shows what the device actually holds, including the PresentValue
    ' that results from the new slots.
    SetValuesToComponents(ReadValueFromNetwork({PropertyIdentifier.PresentValue, PropertyIdentifier.PriorityArray}.ToList))
  End Sub

  Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
    If IsInError Then
      Exit Sub
    End If

    WriteValueToNetwork()
    DialogResult = DialogResult.OK
    Close()
  End Sub

  ''' <summary>
  ''' Does nothing when the read returned Nothing or lacks PriorityArray, leaving the editors
  ''' unchanged.
  ''' </summary>
  Private Sub SetValuesToComponents(propertyValues As Dictionary(Of PropertyIdentifier, Object))
    If propertyValues Is Nothing OrElse Not propertyValues.ContainsKey(PropertyIdentifier.PriorityArray) Then
      Exit Sub
    End If

    Dim priorities As PriorityArray = DirectCast(propertyValues(PropertyIdentifier.PriorityArray), PriorityArray)

    For Each value As CommandPriority In [Enum].GetValues(GetType(CommandPriority))
      Dim prop As ObjectProperty = Component.Properties(GetDisplayName(value))
      ' A member above zero reads priority slot value - 1; for example, priority 8 reads
      ' Priorities(7). Otherwise it reads the PresentValue entry.
      Dim val As Object = If(value > 0, priorities.Priorities(value - 1).EffectiveValue, propertyValues(PropertyIdentifier.PresentValue))
      ' Null or empty values become NaN, which matches the "Null" enum member.
      prop.FastSetValue(If(String.IsNullOrEmpty(val), Single.NaN, val))
      prop.Save()
    Next
  End Sub

  ''' <summary>
  ''' Writes only properties reported as changed. Each one is written to PresentValue at its own
  ''' priority, with the value converted for the object type by GetPresentValueToWrite.
  ''' </summary>
  Private Sub WriteValueToNetwork()
    For Each priority As CommandPriority In [Enum].GetValues(GetType(CommandPriority))
      Dim prop As ObjectProperty = Component.Properties(GetDisplayName(priority))
      If prop.HasChanged Then
        BacnetIPObjectPropertyHelper.WriteObjectProperty(Resource, PropertyIdentifier.PresentValue, BacnetObjectPropertyHelper.GetPresentValueToWrite(Resource.GetObjectIdentifier, prop.Value), priority, -1, -1)
      End If
    Next
  End Sub

  Private Function GetDefaultNameToDisplay() As String
    Return Resource.DisplayName
  End Function

  ''' <summary>
  ''' Uses the device texts only when both InactiveText and ActiveText were read; otherwise it falls
  ''' back to "Inactive" and "Active". The texts come from the Load-time read.
  ''' </summary>
  Private Function GetBinaryStateTextList() As List(Of String)
    Dim stateList As New List(Of String)
    If m_PropertyValuesFromDevice IsNot Nothing AndAlso
       m_PropertyValuesFromDevice.ContainsKey(PropertyIdentifier.InactiveText) AndAlso
       m_PropertyValuesFromDevice.ContainsKey(PropertyIdentifier.ActiveText) Then
      stateList.AddRange({CStr(m_PropertyValuesFromDevice(PropertyIdentifier.InactiveText)),
                         CStr(m_PropertyValuesFromDevice(PropertyIdentifier.ActiveText))})
    Else
      stateList.AddRange({"Inactive", "Active"})
    End If
    Return stateList
  End Function

  ''' <summary>
  ''' Returns an empty list when StateText was not read, so the choice list then holds only "Null".
  ''' </summary>
  Private Function GetMultiStatesStateTextList() As List(Of String)
    Dim stateList As New List(Of String)()
    If m_PropertyValuesFromDevice IsNot Nothing AndAlso
       m_PropertyValuesFromDevice.ContainsKey(PropertyIdentifier.StateText) Then
      stateList.AddRange(CType(m_PropertyValuesFromDevice(PropertyIdentifier.StateText), IEnumerable(Of String)))
    End If
    Return stateList
  End Function

End Class
