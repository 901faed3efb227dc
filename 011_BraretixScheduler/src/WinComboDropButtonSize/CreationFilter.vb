' Reshapes a combo editor's drop-down button while its owner is in edit mode, making the button no
' taller than it is wide, then fitting the text area and the whole element to that height. It
' adjusts after the child elements are built and leaves the default building untouched. Owner must
' be set before elements are created, because it is read on every call.
Imports Infragistics.Win
Imports System
Imports Infragistics.Win.UltraWinEditors
Imports Braretix.Scheduler.Model.Bacnet
Imports Braretix.Scheduler.Model.Bacnet.Enums
Imports Braretix.Scheduler.UI

Namespace WinComboDropButtonSize
    Friend Class CreationFilter
        Implements IUIElementCreationFilter

        ''' <summary>
        ''' Backs Owner; the field and the property share the same storage.
        ''' </summary>
        Public m_Owner As EditorWithEnum

        Public Sub New()
        End Sub

        Public Property Owner() As EditorWithEnum
            Get
                Return m_Owner
            End Get
            Set(ByVal value As EditorWithEnum)
                m_Owner = value
            End Set
        End Property

        Public Sub AfterCreateChildElements(ByVal parent As UIElement) Implements IUIElementCreationFilter.AfterCreateChildElements
            ' Only edit mode is reshaped; other states keep the default layout.
            If m_Owner.IsInEditMode Then
                Dim ele As EditorWithComboUIElement = TryCast(parent, EditorWithComboUIElement)
                ' Other element types pass unchanged.
                If ele Is Nothing Then Return
                Dim dropButton As EditorWithComboDropDownButtonUIElement = DirectCast(ele.GetDescendant(GetType(EditorWithComboDropDownButtonUIElement)), EditorWithComboDropDownButtonUIElement)
                Dim textAreaElement As EditorWithTextUIElement = DirectCast(ele.GetDescendant(GetType(EditorWithTextUIElement)), EditorWithTextUIElement)

                If textAreaElement IsNot Nothing AndAlso dropButton IsNot Nothing Then
                    ' Height becomes the smaller of width and height: a 17 by 20 button becomes 17
                    ' by 17, and a 17 by 12 button stays as it is.
                    Dim newButtonSize As Size = New Size(dropButton.Rect.Width, Math.Min(dropButton.Rect.Width, dropButton.Rect.Height))
                    dropButton.Rect = New Rectangle(dropButton.Rect.Location, newButtonSize)
                    ' The text area starts at the element's location and runs to the button's left
                    ' edge, at the button's new height.
                    textAreaElement.Rect = New Rectangle(ele.Rect.Location, New Size(dropButton.Rect.Left - textAreaElement.Rect.Left, newButtonSize.Height))
                    ' The outer width is text plus button, e.g. 100 + 17 = 117, so the element
                    ' wraps both parts tightly.
                    ele.Rect = New Rectangle(ele.Rect.Location, New Size(textAreaElement.Rect.Width + newButtonSize.Width, newButtonSize.Height))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returning False lets the default child elements be created, so AfterCreateChildElements
        ''' has them to adjust.
        ''' </summary>
        Public Function BeforeCreateChildElements(ByVal parent As UIElement) As Boolean Implements IUIElementCreationFilter.BeforeCreateChildElements
            Return False
        End Function
    End Class

End Namespace
