' Rebuilds the whole dynamic UI whenever the ScheduleMode value of a SmartSense schedule component
' changes. Customizing a ScheduleMode editor leaves the editor unchanged. It only subscribes once
' per component to ScheduleMode.ValueChanged, tracks that component in a set, and Dispose removes
' every such subscription.
Imports System.Collections.Generic
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Network
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Properties

Namespace UIPlatforms.IP.SmartSense.Default

    Public Class IPDynamicUISmartSenseScheduleComponentCustomizationHandler
        Inherits DynamicUICustomizationHandler


        ''' <summary>
        ''' Holds the components whose ScheduleMode.ValueChanged is currently subscribed. Membership
        ''' prevents a second subscription when the same component's editor is customized again,
        ''' which would otherwise rebuild twice per change.
        ''' </summary>
        Private m_RegisteredSmartSenseScheduleComponents As New HashSet(Of SmartSenseScheduleComponent)


        Public Sub New(dynamicUIControl As PropertyContainerDynamicUI)
            MyBase.New(dynamicUIControl)
        End Sub


        Public Overrides Sub Dispose()
            ' Iterates over a copy because UnregisterScheduleComponenteHandlers removes each item
            ' from the set, and changing a HashSet while enumerating it throws.
            For Each scheduleComponent As SmartSenseScheduleComponent In m_RegisteredSmartSenseScheduleComponents.ToList()
                UnregisterScheduleComponenteHandlers(scheduleComponent)
            Next

            MyBase.Dispose()
        End Sub


        Public Overrides ReadOnly Property CustomizesPropertyEditors As Boolean
            Get
                Return True
            End Get
        End Property


        Public Overrides Function CanCustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor) As Boolean
            'SmartSense schedule component's ScheduleMode property
            If (Not TypeOf (prop.Owner) Is SmartSenseScheduleComponent) Then
                Return False
            Else
                ' Reference comparison, so only the owner's own ScheduleMode property qualifies,
                ' not its other properties.
                Return (prop Is DirectCast(prop.Owner, SmartSenseScheduleComponent).ScheduleMode)
            End If
        End Function

        Public Overrides Sub CustomizePropertyEditor(prop As ObjectProperty, editor As PropertyEditor)
            ' The owner is used only to hook its ScheduleMode changes. The editor itself is not
            ' modified.
            Dim scheduleComponent As SmartSenseScheduleComponent = TryCast(prop.Owner, SmartSenseScheduleComponent)

            If (scheduleComponent IsNot Nothing) Then
                RegisterScheduleComponentHandlers(scheduleComponent)
            End If
        End Sub


        Private Sub RegisterScheduleComponentHandlers(scheduleComponent As SmartSenseScheduleComponent)
            If (m_RegisteredSmartSenseScheduleComponents.Contains(scheduleComponent)) Then
                Exit Sub
            End If

            AddHandler scheduleComponent.ScheduleMode.ValueChanged, AddressOf OnScheduleModeChanged

            m_RegisteredSmartSenseScheduleComponents.Add(scheduleComponent)
        End Sub

        Private Sub UnregisterScheduleComponenteHandlers(scheduleComponent As SmartSenseScheduleComponent)
            ' Components that are not in the set are ignored, so repeated or unmatched calls have
            ' no effect.
            If (m_RegisteredSmartSenseScheduleComponents.Contains(scheduleComponent) = False) Then
                Exit Sub
            End If

            RemoveHandler scheduleComponent.ScheduleMode.ValueChanged, AddressOf OnScheduleModeChanged

            m_RegisteredSmartSenseScheduleComponents.Remove(scheduleComponent)
        End Sub


        ''' <summary>
        ''' A rebuild happens only when the root event is a schedule component's ScheduleMode and
        ''' its value actually changed.
        ''' </summary>
        Private Sub OnScheduleModeChanged(sender As Object, e As PropertyValueChangedEventArgs)
            'e.RootEvent.Property is a SmartSenseSchedule component's ScheduleMode property?
            If (TypeOf (e.RootEvent.Property.Owner) Is SmartSenseScheduleComponent) AndAlso
                (e.RootEvent.Property Is DirectCast(e.RootEvent.Property.Owner, SmartSenseScheduleComponent).ScheduleMode) AndAlso
                (e.RootEvent.ValueChanged) Then

                RebuildUI()
            End If
        End Sub


        Private Sub RebuildUI()
            ' Regenerates the entire control asynchronously rather than updating single editors.
            DynamicUIControl.BuildUIAsync()
        End Sub
    End Class
End Namespace
