' Collects the options for adding BACnet resources: the commandable mode, a quantity, a start
' number and a hidden select-objects flag. A nested private component holds these values as
' generic properties. The dialog's public properties forward to it, and on load a dynamic UI
' builder generates the editors from its metadata. Once both ResourceManager and ResourceType are
' set, the component takes the start-number range from the device platform, picks the first free
' index and bounds the quantity. Later changes to Mode or StartNumber recompute the ranges that
' depend on them. Value changes queue a deferred check that puts an error on the quantity editor
' when no index is free.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports System.ComponentModel
Imports Braretix.Network.Win
Imports Braretix.Gpl.Model.Platforms.Bacnet

Namespace UIPlatforms.Bacnet
    ' Dialog used to define add operation options (BACnet specific).
Public Class BacnetAddResourcesOptions

#Region "AddParameters - Nested class"

  ''' <summary>
  ''' Any spans the platform's whole one-based index range. Commandable is the leading block sized
  ''' by the platform's commandable count. NonCommandable starts right after that block. The
  ''' Description text appears in the "no more resource" message.
  ''' </summary>
  Private Enum CommandableMode
    Any
    Commandable
    <Description("Non-Commandable")> NonCommandable
  End Enum

  ''' <summary>
  ''' Reset clears the Range attributes and makes Mode non-operational while values are recomputed.
  ''' Assign puts them back from the freshly computed fields.
  ''' </summary>
  Private Enum AttributeAction
    Reset
    Assign
  End Enum


    ' This class is exclusively designed to be used only by the dialog BacnetAddResourcesOptions.
  Private Class AddParameters
    Inherits Braretix.Shared.Properties.Component

#Region "Fields"

    ''' <summary>
    ''' Set while the class writes StartNumber, Quantity or Mode itself, so OnPropertyChanged does
    ''' not run the synchronization again for those internal writes.
    ''' </summary>
    Private m_ManualChange As Boolean
    Private m_ResourceManager As Braretix.Gpl.Model.Configuration.ResourceManager
    Private m_ResourceType As Type

    ''' <summary>
    ''' One-based bounds filled by GetStartNumberRange and GetQuantityRange, then pushed to the
    ''' editors as RangeAttribute values.
    ''' </summary>
    Private m_MinStartNumber As Integer
    Private m_MaxStartNumber As Integer
    Private m_MinQuantity As Integer
    Private m_MaxQuantity As Integer

    ''' <summary>
    ''' Set by ComputeEffectiveStartNumber when no free start number lies in the range. The dialog
    ''' reads it to show an error on the quantity editor.
    ''' </summary>
    Private m_MaximumNumberOfResourceReached As Boolean

#End Region

#Region "Construction"

    Public Sub New()
    End Sub

#End Region

#Region "IAssignedItem Properties"

    Public Property ResourceManager() As Braretix.Gpl.Model.Configuration.ResourceManager
      Get
        Return m_ResourceManager
      End Get
      Set(ByVal value As Braretix.Gpl.Model.Configuration.ResourceManager)
        ' Assigning the same reference does nothing. A real change recomputes defaults only when
        ' ResourceType is also set.
        If value IsNot m_ResourceManager Then
          Dim oldResourceManager As Braretix.Gpl.Model.Configuration.ResourceManager = m_ResourceManager
          m_ResourceManager = value
          OnResourceManagerChanged(oldResourceManager, m_ResourceManager)
        End If
      End Set
    End Property

    '------------------------------------------------------------------------------------------------------------------------
    Public Property ResourceType() As Type
      Get
        Return m_ResourceType
      End Get
      Set(ByVal value As Type)
        If value IsNot m_ResourceType Then
          Dim oldResourceType As Type = m_ResourceType
          m_ResourceType = value
          OnResourceTypeChanged(oldResourceType, m_ResourceType)
        End If
      End Set
    End Property

#End Region

#Region "AddParameters Properties"

    ''' <summary>
    ''' Mode starts non-operational. RefreshModeOperationalAttribute enables it only when the
    ''' platform reports commandable objects for the resource type.
    ''' </summary>
    <DisplayName("Type")>
    <System.ComponentModel.DefaultValue(CommandableMode.Any)>
    <Operational(False)>
    Public ReadOnly Property Mode() As Braretix.Shared.Properties.GenericProperty(Of CommandableMode)
      Get
        Return Properties("Mode")
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------------------
    <DisplayName("Quantity")>
    <Braretix.Shared.Properties.Range(1, 100)>
    <System.ComponentModel.DefaultValue(1)>
    Public ReadOnly Property Quantity() As Braretix.Shared.Properties.GenericProperty(Of Integer)
      Get
        Return Properties("Quantity")
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------------------
    <DisplayName("Start number")>
    <System.ComponentModel.DefaultValue(1)>
    Public ReadOnly Property StartNumber() As Braretix.Shared.Properties.GenericProperty(Of Integer)
      Get
        Return Properties("StartNumber")
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------------------
    <Browsable(False)>
    <DisplayName("Select objects")>
    <System.ComponentModel.DefaultValue(False)>
    Public ReadOnly Property SelectObjects() As Braretix.Shared.Properties.GenericProperty(Of Boolean)
      Get
        ' Hidden from the generated editors, so it can only be set through the dialog's
        ' SelectObjects property.
        Return Properties("SelectObjects")
      End Get
    End Property

#End Region

#Region "Other Properties"

    Public ReadOnly Property MaximumNumberOfResourceReached() As Boolean
      Get
        Return m_MaximumNumberOfResourceReached
      End Get
    End Property

    '------------------------------------------------------------------------------------------------------------------------
    Public ReadOnly Property MaximumNumberOfResource As Integer
      Get
        ' This is the inclusive count of start numbers. For example, 17..128 gives 112. The result
        ' is 0 when the maximum is below the minimum.
        Dim maximumNumberOfItem As Integer = 0
        If m_MaxStartNumber >= m_MinStartNumber Then
          maximumNumberOfItem = (1 + (m_MaxStartNumber - m_MinStartNumber))
        End If
        Return maximumNumberOfItem
      End Get
    End Property

#End Region

#Region "ComponentBase Overrides"

    ''' <summary>
    ''' The names registered here must match the strings the property getters pass to Properties().
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      MyBase.AddProperty(New Braretix.Shared.Properties.GenericProperty(Of CommandableMode)(Me, "Mode"))
      MyBase.AddProperty(New Braretix.Shared.Properties.GenericProperty(Of Integer)(Me, "Quantity"))
      MyBase.AddProperty(New Braretix.Shared.Properties.GenericProperty(Of Integer)(Me, "StartNumber"))
      MyBase.AddProperty(New Braretix.Shared.Properties.GenericProperty(Of Boolean)(Me, "SelectObjects"))
    End Sub

#End Region

#Region "Property change event handlers"

    Private Sub OnResourceManagerChanged(oldManager As Braretix.Gpl.Model.Configuration.ResourceManager, newManager As Braretix.Gpl.Model.Configuration.ResourceManager)
      ' Both values are needed because SetupDefaults reaches the platform through
      ' ResourceManager.Project and queries it for ResourceType.
      If ResourceManager IsNot Nothing AndAlso ResourceType IsNot Nothing Then
        SetupDefaults()
      End If
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub OnResourceTypeChanged(oldResourceType As System.Type, newResourceType As Type)
      If ResourceManager IsNot Nothing AndAlso ResourceType IsNot Nothing Then
        SetupDefaults()
      End If
    End Sub

#End Region

#Region "Automatic properties synchronizations"

    ' Note: the class synchronizes different properties automatically on property change.
    ' Only specific action on property change examined. The default action is to trigger an event for the property.
    ' The synchronizations are:
    '   - On detecting a change of Mode, update the range values of the start number and the quantity.
    '       1. Update the StartNumber defined maximum range.
    '       2. Update the StartNumber value, which is the minimal index for that Mode+ValueType pair.
    '       3. Update the Quantity defined maximum range. This is computed from the StartNumber defined
    '          maximum range and the StartNumber value.
    '       4. Update the quantity value. This is limited by the Quantity defined maximum range.
    '     It is important to have those actions computed in order in order to resolve dependencies.
    '   - On detecting a change of the StartNumber, update the range value of the quantity.
    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
      ' Only real value changes trigger synchronization, and never while an internal update is
      ' running. The base call below runs in every case, so the dialog still receives the event.
      If Not m_ManualChange AndAlso e.RootEvent.ValueChanged Then
        m_ManualChange = True
        Try
          ' Compares the changed property object by reference against each property instance.
          Select Case True
            Case e.RootEvent.Property Is Mode
              Me.OnModePropertyChanged(e)
            Case e.RootEvent.Property Is StartNumber
              Me.OnStartNumberPropertyChanged(e)
          End Select
        Finally
          m_ManualChange = False
        End Try
      End If

      MyBase.OnPropertyChanged(e)
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub OnModePropertyChanged(e As PropertyValueChangedEventArgs)
      ' Update parameters range.
      Try
        ' The ranges are removed before the new values are written. The Finally block reassigns
        ' them from the new fields even if a computation throws.
        Me.RefreshStartNumberRangeAttribute(AttributeAction.Reset)
        Me.RefreshQuantityRangeAttribute(AttributeAction.Reset)

        ' The order matters. The start range feeds the start number, the quantity range uses
        ' StartNumber.Value, and the quantity is clamped to that range.
        Me.ComputeEffectiveStartNumberRange()
        Me.ComputeEffectiveStartNumber()
        Me.ComputeEffectiveQuantityRange()
        Me.ComputeEffectiveQuantity()
      Finally
        Me.RefreshStartNumberRangeAttribute(AttributeAction.Assign)
        Me.RefreshQuantityRangeAttribute(AttributeAction.Assign)
      End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub OnStartNumberPropertyChanged(e As PropertyValueChangedEventArgs)
      ' A start-number change only moves the quantity bounds. The current quantity value is not
      ' clamped here.
      Me.ComputeEffectiveQuantityRange()
      Me.RefreshQuantityRangeAttribute(AttributeAction.Assign)
    End Sub

#End Region

#Region "Parameter Setup and Adjustments"

    Private Sub SetupDefaults()
      ' This covers Mode.ResetToDefault as well, so resetting Mode does not also run
      ' OnModePropertyChanged.
      Me.m_ManualChange = True
      Try
        Try
          ' Reset disables Mode and drops both ranges. The Assign in Finally re-enables Mode if
          ' commandable objects are supported and applies the computed ranges.
          Me.RefreshAttributes(AttributeAction.Reset)
          Me.Mode.ResetToDefault()

          Me.ComputeEffectiveStartNumberRange()
          Me.ComputeEffectiveStartNumber()
          Me.ComputeEffectiveQuantityRange()
          Me.ComputeEffectiveQuantity()
        Finally
          Me.RefreshAttributes(AttributeAction.Assign)
        End Try
      Finally
        Me.m_ManualChange = False
      End Try
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub ComputeEffectiveStartNumber()
      Dim value As Integer
      ' When no free index exists, the clamped value is still written to StartNumber and the flag
      ' is raised.
      Dim tooManyResource As Boolean = Not Me.TryGetNextStartNumber(value)

      Me.StartNumber.Value = value
      Me.m_MaximumNumberOfResourceReached = tooManyResource
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub ComputeEffectiveQuantity()
      ' Example: with a range of 1..5, a previous 8 becomes 5. When the range is 0..0, the
      ' quantity becomes 0.
      Me.Quantity.Value = Me.SaturateQuantity(Me.Quantity.Value)
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub ComputeEffectiveStartNumberRange()
      Me.GetStartNumberRange(Me.m_MinStartNumber, Me.m_MaxStartNumber)
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub ComputeEffectiveQuantityRange()
      Me.GetQuantityRange(Me.m_MinQuantity, Me.m_MaxQuantity)
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Function TryGetNextStartNumber(ByRef nextStartNumber As Integer) As Boolean
      Dim tooManyResource As Boolean = False
      Dim startNumber As Integer = Integer.MaxValue
      Try
        ' The search starts at the zero-based index just below the range minimum. Adding 1 turns
        ' the returned index back into a one-based start number.
        startNumber = Me.m_ResourceManager.GetFirstResourceIndex(ResourceType, False, Me.m_MinStartNumber - 1) + 1
        ' A result outside [min, max] means no free number is left for this mode.
        tooManyResource = (startNumber < Me.m_MinStartNumber OrElse startNumber > Me.m_MaxStartNumber)
      Catch ex As Exception
        tooManyResource = True ' Unable to find index Means nothing available.
      End Try

      ' Clamps into the range. Example: with 17..128 a result of 200 becomes 128 and is flagged. A
      ' thrown search leaves Integer.MaxValue, which also clamps to the maximum.
      nextStartNumber = Math.Max(Me.m_MinStartNumber, Math.Min(Me.m_MaxStartNumber, startNumber))
      Return Not tooManyResource
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    Private Function SaturateQuantity(ByVal value As Integer) As Integer
      ' Example: with a range of 1..3, a value of 0 becomes 1 and a value of 7 becomes 3.
      Return Math.Max(Me.m_MinQuantity, Math.Min(Me.m_MaxQuantity, value))
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub GetStartNumberRange(ByRef minValue As Integer, ByRef maxValue As Integer)
      Dim numberCommandableResource As Integer
      ' Example: with a platform minimum index of 16 and 10 commandable objects, Commandable gives
      ' 17..26. NonCommandable gives 27 up to the maximum index + 1. Any gives 17 up to the
      ' maximum index + 1.
      Select Case Me.Mode.Value
        Case CommandableMode.Any
          minValue = ResourceManager.Project.DevicePlatform.GetResourceMinimumIndex(ResourceType) + 1
          maxValue = ResourceManager.Project.DevicePlatform.GetResourceMaximumIndex(ResourceType) + 1

        Case CommandableMode.Commandable
          numberCommandableResource = Me.GetMaximumNumberOfCommandableResource(ResourceType)
          minValue = ResourceManager.Project.DevicePlatform.GetResourceMinimumIndex(ResourceType) + 1
          maxValue = minValue + (numberCommandableResource - 1)

        Case CommandableMode.NonCommandable
          minValue = ResourceManager.Project.DevicePlatform.GetResourceMinimumIndex(ResourceType) + 1
          maxValue = ResourceManager.Project.DevicePlatform.GetResourceMaximumIndex(ResourceType) + 1
          Dim numberOfCommandableResource As Integer = Me.GetMaximumNumberOfCommandableResource(ResourceType)
          minValue += numberOfCommandableResource

        ' None of the three defined modes reaches this case. Other values produce an empty 0..0
        ' range.
        Case Else
          minValue = 0
          maxValue = 0
      End Select
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub GetQuantityRange(ByRef minValue As Integer, ByRef maxValue As Integer)
      ' Example: with a maximum start of 128 and a start of 120, the quantity range is 1..9. With
      ' a start of 17 it is 1..100 because of the cap. A start beyond the maximum gives 0..0.
      If Me.m_MaxStartNumber >= StartNumber.Value Then
        minValue = 1
        maxValue = Math.Min(100, Me.m_MaxStartNumber - Me.StartNumber.Value + 1)
      Else
        minValue = 0
        maxValue = 0
      End If
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Function SupportsCommandable(ByVal resourceType As Type) As Boolean
      Return Me.GetMaximumNumberOfCommandableResource(resourceType) > 0
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    Private Function GetMaximumNumberOfCommandableResource(ByVal resourceType As Type) As Integer
      Dim numberCommandableResource As Integer
      ' A platform that is not a BacnetPlatform reports 0. Commandable then gets an empty range
      ' (max = min - 1) and Mode stays disabled.
      Dim platform As BacnetPlatform = TryCast(ResourceManager.Project.DevicePlatform, BacnetPlatform)

      If platform Is Nothing Then
        numberCommandableResource = 0
      Else
        numberCommandableResource = platform.GetSupportedCommandableNumber(resourceType)
      End If
      Return numberCommandableResource
    End Function

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub RefreshAttributes(ByVal action As AttributeAction)
      Me.RefreshModeOperationalAttribute(action)
      Me.RefreshStartNumberRangeAttribute(action)
      Me.RefreshQuantityRangeAttribute(action)
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub RefreshModeOperationalAttribute(ByVal action As AttributeAction)
      Select Case action
        Case AttributeAction.Reset
          ' The Reset action always disables Mode, and the Assign action enables it only when
          ' commandable objects are supported.
          Me.Mode.AddAttribute(New OperationalAttribute(False))

        Case AttributeAction.Assign
          Me.Mode.AddAttribute(
                               New OperationalAttribute(Me.SupportsCommandable(ResourceType))
                              )
      End Select
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub RefreshStartNumberRangeAttribute(ByVal action As AttributeAction)
      Select Case action
        Case AttributeAction.Reset
          Me.StartNumber.RemoveAttribute(Of RangeAttribute)()

        Case AttributeAction.Assign
          ' Uses the values stored by ComputeEffectiveStartNumberRange, so it must run after that
          ' computation.
          Me.StartNumber.AddAttribute(New RangeAttribute(Me.m_MinStartNumber, Me.m_MaxStartNumber))
      End Select
    End Sub

    '------------------------------------------------------------------------------------------------------------------------
    Private Sub RefreshQuantityRangeAttribute(ByVal action As AttributeAction)
      Select Case action
        Case AttributeAction.Reset
          Me.Quantity.RemoveAttribute(Of RangeAttribute)()

        Case AttributeAction.Assign
          Me.Quantity.AddAttribute(New RangeAttribute(Me.m_MinQuantity, Me.m_MaxQuantity))
      End Select
    End Sub

#End Region

  End Class

#End Region

#Region "Fields"

  ''' <summary>
  ''' Declared WithEvents so its PropertyChanged reaches OnParameterPropertyChanged. Every public
  ''' dialog property reads and writes this single instance.
  ''' </summary>
  Private WithEvents m_Parameters As New AddParameters

#End Region

#Region "IAssignedItem Properties"

  Public Property ResourceManager() As Braretix.Gpl.Model.Configuration.ResourceManager
    Get
      Return Me.m_Parameters.ResourceManager
    End Get
    Set(ByVal value As Braretix.Gpl.Model.Configuration.ResourceManager)
      ' Defaults are computed as soon as both ResourceManager and ResourceType are set, in either
      ' order.
      Me.m_Parameters.ResourceManager = value
    End Set
  End Property

  '------------------------------------------------------------------------------------------------------------------------
  Public Property ResourceType() As Type
    Get
      Return Me.m_Parameters.ResourceType
    End Get
    Set(ByVal value As Type)
      Me.m_Parameters.ResourceType = value
    End Set
  End Property

  '------------------------------------------------------------------------------------------------------------------------
  Public Property QuantityToAdd() As Integer
    Get
      Return Me.m_Parameters.Quantity.Value
    End Get
    Set(ByVal value As Integer)
      ' Writing Quantity triggers no synchronization, so the value is not clamped here.
      Me.m_Parameters.Quantity.Value = value
    End Set
  End Property

  '------------------------------------------------------------------------------------------------------------------------
  Public Property StartNumber() As Integer
    Get
      Return Me.m_Parameters.StartNumber.Value
    End Get
    Set(ByVal value As Integer)
      ' Setting the start number from outside recomputes the quantity bounds through the
      ' component's change handling.
      Me.m_Parameters.StartNumber.Value = value
    End Set
  End Property

  '------------------------------------------------------------------------------------------------------------------------
  Public Property SelectObjects() As Object
    Get
      Return Me.m_Parameters.SelectObjects.Value
    End Get
    Set(ByVal value As Object)
      ' The getter returns the boxed Boolean value. The setter converts any value with CBool.
      Me.m_Parameters.SelectObjects.Value = CBool(value)
    End Set
  End Property

#End Region

  Private Sub AddResourcesOptions_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
    Dim uiBuilder As New Braretix.Network.Win.UIGeneration.DynamicUIBuilder With {.RootControlBackColor = pnlEditors.BackColor}
    DirectCast(uiBuilder.PropertyContainerBuilder, TablePropertyContainerUIBuilder).EditorsSpacing = 8
    ' Editors are generated from the component's property metadata and attributes, such as
    ' Browsable, DisplayName and Range.
    uiBuilder.BuildUI(pnlEditors, m_Parameters)

    Dim currentClientSize As Size = ClientSize
    Dim currentEditorHeight As Integer = pnlEditors.Height
    Dim requiredEditorHeight As Integer = pnlEditors.Controls(0).GetPreferredSize(System.Drawing.Size.Empty).Height
    ' The dialog grows by the gap between the generated control's preferred height and the panel
    ' height. Example: client 200, panel 120, preferred 180 gives 260 plus the panel padding and
    ' the control margins.
    Dim missingEditorHeight As Integer = requiredEditorHeight - currentEditorHeight
    Dim requiredPanelHeight As Integer = currentClientSize.Height + missingEditorHeight
    Dim requiredClientHeight As Integer = requiredPanelHeight + pnlEditors.Padding.Top + pnlEditors.Padding.Bottom + pnlEditors.Controls(0).Margin.Top + pnlEditors.Controls(0).Margin.Bottom

    Me.ClientSize = New Size(currentClientSize.Width, requiredClientHeight)

    CenterToScreen()
    ' Runs once at load so that a "maximum reached" state from the defaults shows an error right
    ' away.
    QueueAvailabilityEvaluation()
  End Sub

  '------------------------------------------------------------------------------------------------------------------------
  Private Sub OnParameterPropertyChanged(sender As Object, e As PropertyValueChangedEventArgs) Handles m_Parameters.PropertyChanged
    ' Only Mode, StartNumber and Quantity affect availability, and only real value changes queue
    ' an evaluation.
    If e.ValueChanged AndAlso Linq.Enumerable.Contains(
                                                        New Object() {
                                                          m_Parameters.Mode,
                                                          m_Parameters.StartNumber,
                                                          m_Parameters.Quantity
                                                        },
                                                      e.Property
                                                       ) Then
      QueueAvailabilityEvaluation()
    End If
  End Sub

  '------------------------------------------------------------------------------------------------------------------------
  Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
    ' Move focus away from the editors before checking for errors.
    OK_Button.Focus()
    ' Processes the pending focus change so the editor can commit and validate its value before
    ' the error check.
    Application.DoEvents()
    ' When any editor is in error, the dialog stays open.
    If Not (ObjectBindingHelper.IsChildInError(pnlEditors)) Then
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
      Me.Close()
    End If
  End Sub

  '------------------------------------------------------------------------------------------------------------------------
  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

#Region "Quantity Editor Behavior"

  Private Sub QueueAvailabilityEvaluation()
    If Not (Me.IsDisposed) Then
      ' Before the window handle exists, BeginInvoke cannot be used, so the evaluation runs right
      ' away.
      If Not (Me.Created) Then
        Me.EvaluateAvailability()
      Else
        ' A Static local in an instance method lives once per dialog. It merges several change
        ' events into one deferred evaluation.
        Static scheduled = False
        If Not (scheduled) Then
          scheduled = True
          Me.BeginInvoke(Sub()
                           scheduled = False
                           If Not (Me.IsDisposed) Then
                             Me.EvaluateAvailability()
                           End If
                         End Sub)
        End If
      End If
    End If
  End Sub

  '------------------------------------------------------------------------------------------------------------------------
  Private Sub EvaluateAvailability()
    ' The error is attached to the quantity editor. Nothing happens if that editor was not
    ' generated.
    Dim editor As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(pnlEditors, m_Parameters.Quantity)
    If (editor Is Nothing) Then
      Return
    End If

    If (Me.m_Parameters.MaximumNumberOfResourceReached) Then
      Dim message As String
      If (Me.m_Parameters.Mode.Value <> CommandableMode.Any) Then
        ' Uses the enum Description, for example "Non-Commandable", in the message.
        Dim modeDescription As String = EnumTools.GetEnumMemberDescription(GetType(CommandableMode), Me.m_Parameters.Mode.Value)
        message = String.Format("No more resource available for the type '{0}'. Maximum is {1}.", modeDescription, Me.m_Parameters.MaximumNumberOfResource)
      Else
        message = String.Format("No more resource available. Maximum is {0}.", Me.m_Parameters.MaximumNumberOfResource)
      End If
      editor.CustomError = message
    Else
      ' Clears the error only when one is set, which avoids needless writes to the editor.
      If Not (String.IsNullOrEmpty(editor.CustomError)) Then
        editor.CustomError = String.Empty
      End If
    End If
  End Sub

#End Region
End Class
End Namespace
