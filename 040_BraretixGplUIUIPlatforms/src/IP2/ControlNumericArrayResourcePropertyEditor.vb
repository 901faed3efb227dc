' Property-grid type editor that opens a drop-down grid of numeric-array resources for one integer
' shape property and returns the index of the row the user picks. With a multi-selection it reads
' the property from the first selected shape, but only after checking that all selected objects
' share one exact runtime type. The grid is created for one edit and disposed as soon as it
' returns.
Imports System.ComponentModel
Imports System.Drawing.Design

Imports Braretix.Gpl.Model.Shapes
Imports Braretix.Gpl.UI.UIPlatforms.IP2

Namespace IP2
 Public Class ControlNumericArrayResourcePropertyEditor
  Inherits UITypeEditor

  ''' <summary>
  ''' Passed through to the grid, which uses it to list resource indexes and to open the resource
  ''' configuration.
  ''' </summary>
  Private m_Application As GplApplication
  ''' <summary>
  ''' Key into Shape.Properties for the edited value; the property found there must be an
  ''' IntegerProperty or the cast fails.
  ''' </summary>
  Private m_PropertyName As String

  Public Overrides ReadOnly Property IsDropDownResizable() As Boolean
   Get
    Return True
   End Get
  End Property

  Sub New(ByVal application As GplApplication, ByVal propertyName As String)
   m_Application = application
   m_PropertyName = propertyName
  End Sub

  Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
   Return UITypeEditorEditStyle.DropDown
  End Function

  Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object

   Dim selectedShape As Shape

   ' The property grid passes an array as the instance when several shapes are selected.
   If TypeOf (context.Instance) Is Array Then
    ' multi-selection
    If Not AreArrayElementsOfSameType(DirectCast(context.Instance, Array)) Then
     ' All the selected elements should be of the same type. It shouldn't be possible
     ' but in case it happens...
     Return Nothing
    End If

    selectedShape = DirectCast(DirectCast(context.Instance, Array).GetValue(0), Shape)
   Else
    selectedShape = DirectCast(context.Instance, Shape)
   End If

   ' The grid reads this property's current value to preselect the matching row.
   Dim editedProperty As IntegerProperty = DirectCast(selectedShape.Properties(m_PropertyName), IntegerProperty)

   Dim resourceEditor As New GridViewControlNumericArrayResourceEditor(m_Application)
   Dim selectedID As Integer = resourceEditor.EditValue(m_Application, provider, editedProperty)
   ' The grid's EditValue blocks until the drop-down closes, so disposing here happens after the
   ' user is done.
   DirectCast(resourceEditor, IDisposable).Dispose()

   ' Integer.MinValue means no row was chosen, and the editor then returns the original value.
   If selectedID > Integer.MinValue Then
     Return selectedID
   Else
     Return value
   End If
  End Function

  Private Shared Function AreArrayElementsOfSameType(ByVal array As Array) As Boolean
   For i As Integer = 1 To array.Length - 1
    ' IsNot on Type objects tests exact type identity, so a derived shape type counts as
    ' different; a one-element array passes.
    If array.GetValue(i).GetType IsNot array.GetValue(0).GetType() Then Return False
   Next

   Return True
  End Function
 End Class ' class ControlNumericArrayResourcePropertyEditor
End Namespace
