Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Win.UltraWinSchedule.MonthViewSingle

''' <summary>
''' Replaces the text of every month-view appointment element with fixed text once its child
''' elements exist. No other view is changed.
''' </summary>
Public Class AllDayEventCreationFiler
    Implements IUIElementCreationFilter

#Region "IUIElementCreationFilter Implementation"

    ''' <summary>
    ''' Called after the child elements of the element have been created.
    ''' </summary>
    ''' <param name="parent">Element being created.</param>
    Private Sub AfterCreateChildElements(ByVal parent As UIElement) Implements IUIElementCreationFilter.AfterCreateChildElements
        Dim o_Element As Object = parent

        ' Only embeddable elements are handled; any other element passes through unchanged.
        Dim obj_Embedded As EmbeddableUIElementBase = TryCast(o_Element, EmbeddableUIElementBase)
        If Not obj_Embedded Is Nothing Then
            Dim obj_AppointmentUIElement As AppointmentUIElement = Nothing
            obj_AppointmentUIElement = TryCast(obj_Embedded.GetAncestor(GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.AppointmentUIElement)), Infragistics.Win.UltraWinSchedule.MonthViewSingle.AppointmentUIElement)

            ' GetAncestor returns Nothing outside a month-view AppointmentUIElement, so only
            ' month-view appointments are affected.
            If Not obj_AppointmentUIElement Is Nothing Then
                ' Get the Appointment or Holiday from the Element
                Dim appoint As Appointment = TryCast(obj_AppointmentUIElement.GetContext(GetType(Appointment)), Appointment)
                Dim obj_Holiday As Holiday = Nothing
                ' The Holiday context is read only when no Appointment context is attached.
                If appoint Is Nothing Then
                    obj_Holiday = TryCast(obj_AppointmentUIElement.GetContext(GetType(Holiday)), Holiday)
                End If
                Dim txt_TextElement As TextUIElement

                'Get the TextElement which we need to modify.
                txt_TextElement = TryCast(obj_AppointmentUIElement.GetDescendant(GetType(TextUIElement)), TextUIElement)
                ' Only the first TextUIElement found is changed. The text is replaced whether the
                ' element holds an appointment or a holiday.
                If Not txt_TextElement Is Nothing Then
                    txt_TextElement.Text = "Text changed"
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Called before the child elements of the element are created. Return true in order to skip their creation.
    ''' </summary>
    ''' <param name="parent">Element being created.</param>
    Private Function BeforeCreateChildElements(ByVal parent As UIElement) As Boolean Implements IUIElementCreationFilter.BeforeCreateChildElements
        ' Returning False keeps the default child creation, which AfterCreateChildElements needs
        ' in order to find the text element.
        Return False
    End Function

#End Region

End Class
