#If Not DESIGN Then
Imports Braretix.Shared.Runtime
Imports System.Drawing.Design
Imports System.ComponentModel

''' <summary>
''' Display the display name of the enum item instead of the default equivalent of Enum.ToString that is used when the property should be of an enum type.
''' </summary>
''' <remarks></remarks>
Public Class PropertyDisplayNameListEditor
    Inherits UITypeEditor

    Private m_EditorService As System.Windows.Forms.Design.IWindowsFormsEditorService
    Private m_EscapePressed As Boolean

    Private WithEvents m_EditControl As ListBox

    Public Property EditorService() As System.Windows.Forms.Design.IWindowsFormsEditorService
        Get
            Return Me.m_EditorService
        End Get
        Protected Set(ByVal value As System.Windows.Forms.Design.IWindowsFormsEditorService)
            Me.m_EditorService = value
        End Set
    End Property

#Region " Main "

    ''' <summary>
    ''' DropDown makes the property grid show an arrow that opens EditValue.
    ''' </summary>
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    ''' <summary>
    ''' Returns the chosen display name; on missing context or provider, no editor service, escape,
    ''' no selection or an exception, the incoming value is returned.
    ''' </summary>
    Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        If context Is Nothing OrElse provider Is Nothing Then
            Return value
        End If

        Try

            Me.m_EditorService = CType(provider.GetService(GetType(System.Windows.Forms.Design.IWindowsFormsEditorService)), System.Windows.Forms.Design.IWindowsFormsEditorService)
            If Not Me.m_EditorService Is Nothing Then
                ' typename is obtained by using the description attribute of the property
                Dim typeName As String = context.PropertyDescriptor.Description

                ' get the control
                If Not Me.m_EditControl Is Nothing Then
                    Me.m_EditControl.Dispose()
                End If
                Me.m_EditControl = DirectCast(Me.GetEditControl(typeName, value), ListBox)

                If Not m_EditControl Is Nothing Then
                    ' set the listbox to tbe appearance style of an unbordered windows form drop down
                    ' (system style other styles will clash with the transparency of dropdown effects)
                    Me.m_EditControl.BorderStyle = BorderStyle.None

                    ' Reset on each showing so a flag left by an earlier edit on this instance
                    ' cannot cancel this one.
                    Me.m_EscapePressed = False

                    ' show the control (this will block until the control is closed)
                    Me.m_EditorService.DropDownControl(Me.m_EditControl)

                    If Me.m_EscapePressed Then
                        Return value
                    End If

                    ' if the control has been initialised check the value
                    If Not Me.m_EditControl.SelectedItem Is Nothing Then
                        ' set the property of the control
                        Return DirectCast(Me.m_EditControl.SelectedItem, UI.EnumEditorItem).DisplayName
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message & " context.PropertyDescriptor.Description = " & context.PropertyDescriptor.Description & " and value = " & Convert.ToString(value), ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return value

    End Function

    ''' <summary>
    ''' Closes only with an item selected, so clicking empty space keeps the list open; closing
    ''' unblocks DropDownControl.
    ''' </summary>
    Private Sub m_EditControl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_EditControl.Click
        If Not Me.m_EditControl.SelectedItem Is Nothing Then
            Me.m_EditorService.CloseDropDown()
        End If
    End Sub

    Private Sub TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_EditControl.TextChanged
        Me.m_EditorService.CloseDropDown()
    End Sub

#End Region

#Region " Helpers "

    Private Function GetEditControl(ByVal typename As String, ByVal value As Object) As Control

        ' create a list box
        Dim editControl As New ListBox
        Dim selectedItem As UI.EnumEditorItem = Nothing

        ' Type.GetType needs an assembly-qualified name unless the type is in the calling assembly
        ' or mscorlib; otherwise it returns Nothing.
        For Each itm As [Enum] In Tool.[Enum].GetSortedValues(Type.GetType(typename))
            ' Each item has its own handler, so a bad member shows a message and is skipped rather
            ' than ending the loop.
            Try
                Dim displayNameAttr As Model.Enums.DisplayNameAttribute = Tool.Attribute.GetDisplayNameAttribute(itm)
                Dim item As New UI.EnumEditorItem(Convert.ToInt32(itm), displayNameAttr.Name, displayNameAttr.NumericValue, displayNameAttr.DisplayName)
                editControl.Items.Add(item)
                item.Tag = itm

                ' Matching is by display name, so the current value must be the name text, as
                ' EditValue returns it.
                If Not value Is Nothing AndAlso item.DisplayName.Equals(value) Then
                    selectedItem = item
                End If
            Catch ex As Exception
                MessageBox.Show("GetEditControl error " & ex.Message, ApplicationInformation.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Next itm

        ' With no match nothing is selected, so closing the drop-down without a click leaves the
        ' value unchanged.
        If Not selectedItem Is Nothing Then
            editControl.SelectedItem = selectedItem
        End If

        Return editControl

    End Function

#End Region

End Class
#End If
