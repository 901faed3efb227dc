' Decides which property groups of the dynamic UI get an extra image preview control, and builds
' that control. CanCustomizeGroupControl accepts only a non-empty group whose first property
' belongs to a SmartSenseSimpleConfigurationResource and which holds that resource's CustomImage
' or Logo property. CustomizeGroupControl relies on that check having passed. It wires a preview
' to the matching image holder and default bitmap, then appends it to the group's
' TableLayoutPanel.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.[Default]
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports System.Collections.Generic
Imports System.Windows.Forms

Namespace UIPlatforms.IP.SmartSense.Default

  ''' <summary>
  ''' Customizes the UI of the SmartSense configuration resource's CustomImage and Logo property groups
  ''' by adding a <see cref="SmartSenseConfigurationImageSelectionPreview"/> control to the group.
  ''' </summary>
  Public Class IPDynamicUISmartSenseConfigurationCustomizationHandler
    Inherits DynamicUICustomizationHandler

    Public Overrides ReadOnly Property CustomizesGroupControl() As Boolean
      Get
        Return True
      End Get
    End Property

    Public Sub New(ByVal dynamicUIControl As PropertyContainerDynamicUI)
      MyBase.New(dynamicUIControl)
    End Sub

    ' Only the group control is customized: property editors are left as they are.
    Public Overrides ReadOnly Property CustomizesPropertyEditors() As Boolean
      Get
        Return False
      End Get
    End Property

    Public Overrides Function CanCustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As Braretix.Network.Win.PropertyEditor) As Boolean
      Return False
    End Function

    Public Overrides Sub CustomizePropertyEditor(ByVal prop As ObjectProperty, ByVal editor As Braretix.Network.Win.PropertyEditor)
    End Sub

    Public Overrides Function CanCustomizeGroupControl(ByVal group As PropertyGroup, ByVal filteredProps As List(Of ObjectProperty), ByVal container As Control) As Boolean
      ' Checking for an empty group first keeps Properties(0) below from being read on an empty
      ' list.
      If group.Properties.Count = 0 Then
        Return False
      End If

      ' The owner of the first property stands for the whole group's resource.
      If TypeOf group.Properties(0).Owner IsNot SmartSenseSimpleConfigurationResource Then
        Return False
      End If

      Dim resource As SmartSenseSimpleConfigurationResource = CType(group.Properties(0).Owner, SmartSenseSimpleConfigurationResource)

      ' Membership is checked by the property objects themselves, so only this resource's own
      ' CustomImage or Logo counts.
      Return group.Properties.Contains(resource.CustomImage) OrElse group.Properties.Contains(resource.Logo)
    End Function

    Public Overrides Sub CustomizeGroupControl(ByVal group As PropertyGroup, ByVal props As List(Of ObjectProperty), ByVal container As Control)

      ' There is no guard here, so this method must only run after CanCustomizeGroupControl
      ' returned True; otherwise the index or the cast can throw.
      Dim resource As SmartSenseSimpleConfigurationResource = CType(group.Properties(0).Owner, SmartSenseSimpleConfigurationResource)

      ' Select Case True takes the first Case that matches, so a group holding both CustomImage
      ' and Logo gets only the CustomImage preview.
      Select Case True
        Case group.Properties.Contains(resource.CustomImage)
          Dim imageSelectionPreview As New SmartSenseConfigurationImageSelectionPreview()
          ' The tree manager is kept as the preview's service provider, and the preview later
          ' hands it to its reset icon.
          imageSelectionPreview.ServiceProvider = DynamicUIControl.TreeManager
          imageSelectionPreview.DefaultImage = SmartSenseSimpleConfigurationResource.DefaultCustomImageBitmap
          imageSelectionPreview.CustomImageHolder = resource.CustomImage.Value
          ' The preview is filled before it is added, so it shows the image the holder currently
          ' has.
          imageSelectionPreview.UpdateImagePreview()

          ' The container is assumed to be a TableLayoutPanel; any other control type makes this
          ' cast throw InvalidCastException.
          With CType(container, TableLayoutPanel)
            .RowCount += 1
            .Controls.Add(imageSelectionPreview)
            ' The new control is moved to child index RowCount - 1; for example, 3 rows become 4
            ' and the preview gets index 3.
            .Controls.SetChildIndex(imageSelectionPreview, .RowCount - 1)
          End With

        Case group.Properties.Contains(resource.Logo)
          Dim imageSelectionPreview As New SmartSenseConfigurationImageSelectionPreview()
          imageSelectionPreview.ServiceProvider = DynamicUIControl.TreeManager
          imageSelectionPreview.DefaultImage = SmartSenseSimpleConfigurationResource.DefaultLogoBitmap
          imageSelectionPreview.CustomImageHolder = resource.Logo.Value
          imageSelectionPreview.UpdateImagePreview()

          With CType(container, TableLayoutPanel)
            .RowCount += 1
            .Controls.Add(imageSelectionPreview)
            .Controls.SetChildIndex(imageSelectionPreview, .RowCount - 1)
          End With

      End Select
    End Sub

    Public Overrides Sub Dispose()
      ' Returning early makes a second Dispose call do nothing.
      If Me.IsDisposed Then Exit Sub

      MyBase.Dispose()
    End Sub
  End Class


End Namespace 'Braretix.Gpl.UIPlatforms.IP.SmartSense.Default
