' Dialog for choosing a feature and a pole number for a new point. Both values live in one nested
' parameter component, whose editors are generated into pnlEditors when the form loads. The form's
' Feature and Pole properties read and write that same component, so a caller can preset values
' before showing the dialog and read them back after OK. The Pole editor is shown or hidden as the
' selected feature changes.
Imports System.ComponentModel
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties

Namespace UIPlatforms.IP.NLight
Public Class AddPointForm

  ''' <summary>
  ''' Property container whose attributes drive the generated editors: Pole defaults to 1, is
  ''' limited to 1 through 9, and starts hidden.
  ''' </summary>
  Private Class AddPointParameters
    Inherits [Shared].Properties.Component

    ''' <summary>
    ''' Feature
    ''' </summary>
    ''' <remarks></remarks>
    <DisplayName("Feature")>
    <CustomEnumProvider("GetFeatures", False, True, True)>
    Public ReadOnly Property Feature As GenericProperty(Of Gpl.Model.Configuration.IP.NLight.NLightFeature)
      Get
        Return Properties("Feature")
      End Get
    End Property

    ''' <summary>
    ''' Pole
    ''' </summary>
    ''' <remarks></remarks>
    <DisplayName("Pole")>
    <DefaultValue(1)>
    <Range(1, 9)>
    <Operational(False, PropertyOperationState.Hidden)>
    Public ReadOnly Property Pole As GenericProperty(Of Int32)
      Get
        Return Properties("Pole")
      End Get
    End Property

    ''' <summary>
    ''' The names registered here must match the keys the Feature and Pole getters look up in
    ''' Properties.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
      AddProperty(New GenericProperty(Of Gpl.Model.Configuration.IP.NLight.NLightFeature)(Me, "Feature"))
      AddProperty(New GenericProperty(Of Int32)(Me, "Pole"))
    End Sub

    ''' <summary>
    ''' Runs the base handling first, then re-evaluates Pole visibility only when the Feature
    ''' property is the one that changed.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
      MyBase.OnPropertyChanged(e)

      'If Feature property changed, show/hide Pole property according to the selected feature
      If e.Property Is Me.Feature Then
        'Is feature having a corresponding Pole ?
        If Gpl.Model.Configuration.IP.NLight.NLightFeatureHelper.IsFeatureApplicableToPoles(Me.Feature.Value) Then
          Me.Pole.AddAttribute(New OperationalAttribute(True)) 'Show Pole editor
        Else
          Me.Pole.AddAttribute(New OperationalAttribute(False, PropertyOperationState.Hidden)) 'Hide Pole editor
        End If
      End If

    End Sub

    ''' <summary>
    ''' Returns the list NLightFeature applicable for points creation
    ''' </summary>
    Private Function GetFeatures() As List(Of [Shared].Properties.PropertyEnumMember)
      Dim _Members As New List(Of [Shared].Properties.PropertyEnumMember)

      ' Fills the list named in Feature's CustomEnumProvider with every enum value applicable to
      ' the BACnet object resource type, labelled by its enum description. The list is empty if no
      ' value applies.
      For Each itemValue As Gpl.Model.Configuration.IP.NLight.NLightFeature In [Enum].GetValues(GetType(Gpl.Model.Configuration.IP.NLight.NLightFeature))
        If Gpl.Model.Configuration.IP.NLight.NLightFeatureHelper.IsFeatureApplicableToResource(itemValue, GetType(Gpl.Model.Configuration.IP.NLight.NLightDeviceBacnetObjectResource)) Then
          _Members.Add(New PropertyEnumMember(itemValue, [Shared].Tools.EnumTools.GetEnumMemberDescription(GetType(Gpl.Model.Configuration.IP.NLight.NLightFeature), itemValue)))
        End If
      Next

      Return _Members
    End Function

  End Class

  ''' <summary>
  ''' A single instance serves both the generated editors and the public properties, so values set
  ''' before Load appear in the editors.
  ''' </summary>
  Private m_Parameters As New AddPointParameters

  Public Property Feature As Gpl.Model.Configuration.IP.NLight.NLightFeature
    Get
      Return Me.m_Parameters.Feature.Value
    End Get
    Set(value As Gpl.Model.Configuration.IP.NLight.NLightFeature)
      Me.m_Parameters.Feature.Value = value
    End Set
  End Property

  Public Property Pole As Int32
    Get
      Return Me.m_Parameters.Pole.Value
    End Get
    Set(value As Int32)
      Me.m_Parameters.Pole.Value = value
    End Set
  End Property

  Private Sub AddPointForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Dim _UIBuilder As New UIGeneration.DynamicUIBuilder()
    _UIBuilder.RootControlBackColor = Me.pnlEditors.BackColor
    ' The cast requires the container builder to be a TablePropertyContainerUIBuilder; any other
    ' type throws InvalidCastException.
    CType(_UIBuilder.PropertyContainerBuilder, UIGeneration.TablePropertyContainerUIBuilder).EditorsSpacing = 8
    Call _UIBuilder.BuildUI(Me.pnlEditors, Me.m_Parameters)

  End Sub

  Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

    'Ensure focus is stolen from editors
    Me.btnOK.Focus()
    ' Moving focus and pumping messages lets the active editor commit its value and flag errors
    ' before the check below.
    Application.DoEvents()

    ' The dialog stays open while any editor under pnlEditors is in error.
    If Not ObjectBindingHelper.IsChildInError(Me.pnlEditors) Then
      Me.DialogResult = Windows.Forms.DialogResult.OK
      Me.Close()
    End If

  End Sub

  Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub
End Class
End Namespace
