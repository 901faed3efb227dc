' A borderless list box is shown as a drop-down editor so the user can pick one of the resource
' indexes the device platform reports as available for a limited resource. EditValue fills and
' sizes the list, then opens it through the editor service and waits there until the drop-down
' closes. A selection change sets m_ItemSelected and closes the drop-down, and EditValue reads
' that flag afterwards to choose its result.
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports System.Windows.Forms.Design

Namespace UIPlatforms
  Public Class DefaultLimitedResourceEditorControl
    Inherits ListBox
    Implements ILimitedResourceEditor

    Private Class ItemInfo
      Private m_ResourceName As String
      Private m_Index As Integer

      Public ReadOnly Property ResourceName As String
        Get
          Return Me.m_ResourceName
        End Get
      End Property


      Public ReadOnly Property Index As Integer
        Get
          Return Me.m_Index
        End Get
      End Property


      Public ReadOnly Property Description As String
        Get
          ' Shows the index one-based: resource name "Timer" with index 0 gives "Timer 1".
          Return Me.m_ResourceName & " " & CStr(Me.m_Index + 1)
        End Get
      End Property


      Public Sub New(resourceName As String, index As Integer)
        Me.m_ResourceName = resourceName
        Me.m_Index = index
      End Sub
    End Class

    Private m_Provider As IServiceProvider
    Private m_ItemSelected As Boolean = False

    Public Sub New()
      Me.IntegralHeight = False
      Me.BorderStyle = BorderStyle.None
      Me.Font = New Font("Verdana", 8.0F)
      ' The list box shows each ItemInfo through its Description property.
      Me.DisplayMember = "Description"
    End Sub


    Public Function EditValue(application As GplApplication, provider As IServiceProvider, limitedResource As ILimitedResource) As Integer Implements ILimitedResourceEditor.EditValue
      Dim measureGraphics As System.Drawing.Graphics = CreateGraphics()
      ' The cast requires limitedResource to be a Block, or an InvalidCastException is thrown.
      Dim indexes As List(Of Integer) = application.DevicePlatform.GetAvailableResourceIndexes(CType(limitedResource, Block).Project, limitedResource.ResourceType)
      Dim resourceName As String = Braretix.Gpl.Model.Configuration.ResourceManager.GetResourceDisplayName(limitedResource.ResourceType)
      Items.Clear()
      Dim maxWidth As Integer = 0
      For Each i As Integer In indexes
        Dim info As ItemInfo = New ItemInfo(resourceName, i)
        Items.Add(info)
        Dim itemWidth As Integer = CInt(measureGraphics.MeasureString(info.Description, Font).Width)
        If itemWidth > maxWidth Then
          maxWidth = itemWidth
        End If

        ' The current index is preselected before the handler is attached, so this doesn't count
        ' as a user choice.
        If i = limitedResource.Index Then
          SelectedIndex = Items.Count - 1
        End If
      Next

      measureGraphics.Dispose()
      ' Width is the widest entry plus scroll bar and 10 px: a widest entry of 60 px with a 17 px
      ' scroll bar gives 87 px. Height is capped at 210 px.
      Size = New Size(maxWidth + SystemInformation.VerticalScrollBarWidth + 10, Math.Min(210, PreferredHeight))
      m_Provider = provider
      AddHandler SelectedIndexChanged, AddressOf OnEditValueSelectedIndexChanged
      ' DropDownControl blocks until CloseDropDown is called or the user dismisses the drop-down.
      CType(m_Provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService).DropDownControl(Me)
      RemoveHandler SelectedIndexChanged, AddressOf OnEditValueSelectedIndexChanged
      ' Integer.MinValue is returned when the drop-down closed without any selection change.
      Dim result As Integer = Integer.MinValue
      If m_ItemSelected Then
        m_ItemSelected = False
        ' If the selection was cleared, the resource's current index is kept.
        result = If(SelectedItem IsNot Nothing, DirectCast(SelectedItem, ItemInfo).Index, limitedResource.Index)
      End If

      Return result
    End Function

    Private Sub OnEditValueSelectedIndexChanged(sender As Object, e As EventArgs)
      m_ItemSelected = True
      ' Closing on the first change lets a single click commit the choice.
      CType(m_Provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService).CloseDropDown()
    End Sub
  End Class
End Namespace
