' Hosts a PropertyContainerDynamicUI for the assigned IObjectPropertyContainer inside a dialog and
' ends the dialog with OK, Cancel or Abort. Assigning Container only stores it and calls the
' OnContainerChanged hook. The UI is built on Load, or when BuildUI is called, which replaces any
' earlier dynamic control. Derived forms can change how the control is created, customized and
' disposed, and the form can resize itself to the control's preferred size once the UI is built.
Option Explicit On
Option Strict On

Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties
Imports Braretix.Win.Forms


''' <summary>
''' Form to display the dynamic user interface of a <see cref="IObjectPropertyContainer"/> instance.
''' </summary>
Public Class PropertyContainerDynamicUIForm
  Inherits ObjectForm


#Region "Fields & Properties"

  ''' <summary>
  ''' Backing value for <see cref="Container"/>.
  ''' </summary>
  ''' <remarks></remarks>
  Private WithEvents m_Container As IObjectPropertyContainer

  Private m_DynamicUIControl As PropertyContainerDynamicUI

  ''' <summary>
  ''' Receives each newly created dynamic control before it is given the container, so customization
  ''' handlers are attached first.
  ''' </summary>
  Private m_UICustomizationHandlersRegistrationCallback As Action(Of PropertyContainerDynamicUI)

  Private m_AutoSizeWhenBuilt As Boolean

#End Region

#Region "Public Properties"

  Protected ReadOnly Property DynamicUIControl As PropertyContainerDynamicUI
    Get
      Return m_DynamicUIControl
    End Get
  End Property

  Public Property Container As IObjectPropertyContainer
    Get
      Return m_Container
    End Get
    Set(value As IObjectPropertyContainer)
      SetContainer(value)
    End Set
  End Property

  Public Property UICustomizationHandlersRegistrationCallback As Action(Of PropertyContainerDynamicUI)
    Get
      Return m_UICustomizationHandlersRegistrationCallback
    End Get
    Set(value As Action(Of PropertyContainerDynamicUI))
      m_UICustomizationHandlersRegistrationCallback = value
    End Set
  End Property

  Public Property AutoSizeWhenBuilt As Boolean
    Get
      Return m_AutoSizeWhenBuilt
    End Get
    Set(value As Boolean)
      ' Only a change from False to True resizes at once. Otherwise resizing waits for the next
      ' UIBuilt event.
      If m_AutoSizeWhenBuilt <> value Then
        m_AutoSizeWhenBuilt = value
        If m_AutoSizeWhenBuilt = True Then
          AdjustToPreferredSize()
        End If
      End If
    End Set
  End Property

#End Region

#Region "Public Methods"

  Protected Overridable Sub SetContainer(container As IObjectPropertyContainer)

    ' Compares references, so assigning the same container again does not raise
    ' OnContainerChanged.
    If m_Container IsNot container Then

      Dim oldContainer = m_Container
      m_Container = container
      OnContainerChanged(oldContainer, container)
    End If
  End Sub

  Protected Overridable Sub OnContainerChanged(oldContainer As IObjectPropertyContainer, newContainer As IObjectPropertyContainer)

  End Sub

  Private Sub PropertyContainerDynamicUIForm_Load(sender As Object, e As EventArgs) Handles Me.Load

    ' A form shown without a container closes itself with Abort instead of showing an empty panel.
    If Me.Container Is Nothing Then
      EndDialog(Windows.Forms.DialogResult.Abort)
    Else
      BuildUI()
    End If

  End Sub

  Protected Overridable Sub OnOKClick(sender As Object, e As EventArgs) Handles btnOK.Click

    ' OK stays open while IsInError is True. Cancel always closes.
    If IsInError = False Then
      EndDialog(Windows.Forms.DialogResult.OK)
    End If

  End Sub

  Protected Overridable Sub OnCancelClick(sender As Object, e As EventArgs) Handles btnCancel.Click

    EndDialog(Windows.Forms.DialogResult.Cancel)

  End Sub

  Private Sub EndDialog(result As Windows.Forms.DialogResult)

    Me.DialogResult = result
    Me.Close()

  End Sub

#End Region

#Region "Building UI"

  Public Sub BuildUI()

    ' The old control is disposed first, so a rebuild never leaves two controls in pnlDynamicUI.
    DisposeDynamicUIControl()

    If Me.Container IsNot Nothing Then

      Me.m_DynamicUIControl = CreateDynamicUIControl()
      Me.m_DynamicUIControl.Dock = DockStyle.Fill
      Me.pnlDynamicUI.Controls.Add(Me.m_DynamicUIControl)
      ' The container is assigned only after the control is docked and added, and after
      ' CreateDynamicUIControl has attached its handlers.
      Me.m_DynamicUIControl.PropertyContainer = Me.Container

    End If

  End Sub

  Protected Overridable Sub DisposeDynamicUIControl()

    If m_DynamicUIControl IsNot Nothing Then
      m_DynamicUIControl.Dispose()
      ' Clearing the field makes AdjustToPreferredSize skip resizing until a new control exists.
      m_DynamicUIControl = Nothing
    End If

  End Sub

  Protected Overridable Function CreateDynamicUIControl() As PropertyContainerDynamicUI

    Dim dynamicUIControl = InstanciateDynamicUIControl()

    RegisterDynamicUICustomizationHandlers(dynamicUIControl)
    AddHandler dynamicUIControl.UIBuilt, Sub()
                                            If AutoSizeWhenBuilt Then
                                              AdjustToPreferredSize()
                                            End If
                                          End Sub

    Return dynamicUIControl

  End Function

  Protected Overridable Function InstanciateDynamicUIControl() As PropertyContainerDynamicUI

    Return New PropertyContainerDynamicUI()

  End Function

  Protected Overridable Sub RegisterDynamicUICustomizationHandlers(dynamicUIControl As PropertyContainerDynamicUI)

    If UICustomizationHandlersRegistrationCallback IsNot Nothing Then
      UICustomizationHandlersRegistrationCallback.Invoke(dynamicUIControl)
    End If

  End Sub

  Public Sub AdjustToPreferredSize()

    If DynamicUIControl IsNot Nothing AndAlso
       DynamicUIControl.Controls.Count <> 0 Then

      ' The first child must be a ScrollableControl, or DirectCast throws. Its preferred size is
      ' read while AutoScroll is off, and AutoScroll is turned back on afterwards.
      DirectCast(DynamicUIControl.Controls.Item(0), ScrollableControl).AutoScroll = False
      ' The client area takes the child's preferred width and its height plus the button panel.
      ' For example, a 300×200 preferred size with a 40-pixel button panel gives 300×240.
      Me.ClientSize = New Size(DynamicUIControl.Controls.Item(0).PreferredSize.Width,
                               DynamicUIControl.Controls.Item(0).PreferredSize.Height + Me.pnlButtons.Height)
      DirectCast(DynamicUIControl.Controls.Item(0), ScrollableControl).AutoScroll = True
      Me.StartPosition = FormStartPosition.CenterScreen

    End If

  End Sub

#End Region

End Class
