' Provides a text conversion and a grid editor for fonts. SimpleFontConverter turns a Font into
' short text, exposes only six sub-properties in a fixed order, and rejects sizes outside 4 to 72
' when a font is rebuilt from edited sub-properties. SimpleFontEditor opens a reused modal
' FontDialog limited to the same 4 to 72 range, starting from the current font, and returns the
' chosen font.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Public Class SimpleFontConverter
    Inherits System.Drawing.FontConverter

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
                                         ByVal culture As System.Globalization.CultureInfo, _
                                         ByVal value As Object, _
                                         ByVal destinationType As System.Type) As Object
        ' Is this font parameter ?
        If Object.Equals(destinationType, GetType(String)) Then
            ' Values that are not Fonts, and other target types, fall through to the base
            ' FontConverter.
            Dim valueFont As Font = TryCast(value, Font)
            If (valueFont IsNot Nothing) Then
                Dim styleText As String = String.Empty
                If valueFont.Style <> FontStyle.Regular Then
                    ' The "G" format of the flags gives names such as "Bold, Italic". So Arial 10
                    ' bold becomes "Name=Arial, Size=10, Style=(Bold)", and a regular font drops
                    ' the Style part.
                    styleText = valueFont.Style.ToString("G")
                End If
                If String.IsNullOrEmpty(styleText) Then
                    Return String.Format("Name={0}, Size={1}", valueFont.Name, valueFont.Size)
                Else
                    Return String.Format("Name={0}, Size={1}, Style=({2})", valueFont.Name, valueFont.Size, styleText)
                End If
            End If
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

    Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, _
                                            ByVal value As Object, _
                                            ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection

        Dim subProperties As New List(Of System.ComponentModel.PropertyDescriptor)
        Dim prop As System.ComponentModel.PropertyDescriptor
        ' The Font's full descriptor set is filtered by name, so every other Font property is
        ' hidden in the grid.
        For Each prop In System.ComponentModel.TypeDescriptor.GetProperties(GetType(Font), attributes)
            Select Case prop.Name
                Case "Name", "Size", "Bold", "Underline", "Strikeout", "Italic"
                    subProperties.Add(prop)
            End Select
        Next prop

        ' Sort returns a new collection ordered by this name list, which fixes the grid order
        ' instead of leaving it alphabetical.
        Return New System.ComponentModel.PropertyDescriptorCollection(subProperties.ToArray).Sort(New String() {"Name", "Size", "Bold", "Italic", "Underline", "Strikeout"})
    End Function

    Public Overrides Function CreateInstance(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
                                             ByVal propertyValues As System.Collections.IDictionary) As Object
        ' The base class builds the Font from the edited sub-values first; the size check runs on
        ' the result. For example, Size 80 throws, and Size 4 or 72 passes.
        Dim obj As Object = MyBase.CreateInstance(context, propertyValues)
        If (TypeOf obj Is Font) AndAlso _
           (CType(obj, Font).Size < 4 Or CType(obj, Font).Size > 72) Then
            Throw New ArgumentException("The font size must be between 4 and 72.")
        End If
        Return obj
    End Function

End Class

Public Class SimpleFontEditor

    Inherits UITypeEditor

    ''' <summary>
    ''' The dialog is created on first use and kept, so later edits by the same editor reuse it with
    ''' its last state.
    ''' </summary>
    Private m_FontDialog As FontDialog

    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.Modal
    End Function

    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, _
                                        ByVal provider As System.IServiceProvider, _
                                        ByVal value As Object) As Object
        If (m_FontDialog Is Nothing) Then
            m_FontDialog = New FontDialog
            m_FontDialog.ShowApply = False
            m_FontDialog.ShowColor = False
            m_FontDialog.ShowHelp = False
            m_FontDialog.MinSize = 4
            m_FontDialog.MaxSize = 72
            m_FontDialog.FontMustExist = True
            m_FontDialog.AllowScriptChange = False
            m_FontDialog.AllowVerticalFonts = False
        End If
        Dim valueFont As Font = TryCast(value, Font)
        If valueFont IsNot Nothing Then
            ' The dialog opens on the current font; a non-Font value leaves whatever font the
            ' dialog last held.
            m_FontDialog.Font = valueFont
        End If
        If m_FontDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            value = m_FontDialog.Font
        End If
        ' A cancelled dialog returns the incoming value unchanged.
        Return value
    End Function

End Class
