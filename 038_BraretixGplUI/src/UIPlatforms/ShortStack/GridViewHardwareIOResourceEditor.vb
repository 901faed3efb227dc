' Shows ShortStack hardware input or output resources in a grid whose columns are fixed at
' construction: a Source column only when the platform supports extended IO, then Number, Name, a
' Type column bound differently for inputs and outputs, and Format. Each resource index becomes
' one row tagged with that index, with its cells filled column by column from
' GetColumnValueToDisplay.
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Platforms.ShortStack

Namespace UIPlatforms.ShortStack

#Region "ShortStack Hardware IO Resource Editor"

Public Class GridViewHardwareIOResourceEditor
  Inherits GridViewLimitedResourceEditor

  Private m_Loading As Boolean

#Region "Constructors"

  Public Sub New(application As GplApplication, resourceType As Type)
    MyBase.New(application, resourceType)

    ' The device platform must be a ShortStackPlatform, because DirectCast throws for any other
    ' type.
    If DirectCast(Me.Application.DevicePlatform, ShortStackPlatform).SupportsExtendedIO Then
      ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Source", "Source", "GetSourceNameToDisplay()"))
    End If
    ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Number", "Number", "GetDefaultNameToDisplay()"))
    ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Name", "Name", "Name"))
    ' Only input and output resources get a Type column, and each binds it to a different member;
    ' any other resource type leaves the column out.
    If resourceType Is GetType(ShortStackHardwareInputResource) Then
      ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SignalInterpretation", "Type", "SignalInterpretation/Value"))
    ElseIf resourceType Is GetType(ShortStackHardwareOutputResource) Then
      ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "SignalType", "Type", "SignalType/Value"))
    End If
    ResourceGridColumns.Add(New LimitedResourceEditorTextGridColumn(Me, "Format", "Format", "ResourceFormat"))

  End Sub

#End Region

  ''' <summary>
  ''' The base hook is suppressed because the constructor adds the Number column itself, after the
  ''' optional Source column.
  ''' </summary>
  Protected Overrides Sub AddNumberColumn()
    ' Do nothing: we need to do this manually.
  End Sub

  Protected Overrides Sub AddResourceIndexInView(index As Integer)

    ' The flag is raised only while the empty row is created and tagged, and the Finally clears it
    ' before any cell is filled.
    m_Loading = True

    Dim row As DataGridViewRow
    Try
      Rows.Add()
      ' Rows.Add appends, so the new row is the last one, and its Tag keeps the resource index it
      ' shows.
      row = Rows.Item(Rows.Count - 1)
      row.Tag = index
    Finally
      m_Loading = False
    End Try

    ' Cells are looked up by each resource column's name, so every entry in ResourceGridColumns
    ' needs a grid column with the same name.
    For Each resourceColumn In ResourceGridColumns
      row.Cells(resourceColumn.Name).Value = GetColumnValueToDisplay(index, resourceColumn)
    Next resourceColumn

  End Sub

End Class

#End Region

End Namespace
