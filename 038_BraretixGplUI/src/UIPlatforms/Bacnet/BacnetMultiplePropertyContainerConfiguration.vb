' A dynamic property editor for several property containers at once, held in PropertyContainers,
' which adjusts which editor customizations apply to the group. After the base class decides, the
' alarm configure link is kept only when every container carries a multi-state alarm, and lookup
' table editors are always suppressed. Format link editors keep the base decision.
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common.ViewModel
Imports Braretix.Gpl.Model.Configuration.Bacnet.ViewModel
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet.Configuration.ViewModel
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Rx.Collections
Imports Braretix.Shared.UI.ViewModel
Imports Braretix.Win
Imports System.Reactive.Disposables
Imports System.Reactive.Expressions
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports System.Windows.Forms

Namespace UIPlatforms.Bacnet
    Public Class BacnetMultiplePropertyContainerConfiguration
        Inherits PropertyContainerDynamicUI

        Private m_Application As GplApplication
        Public ReadOnly Property Application As GplApplication
            Get
                Return m_Application
            End Get
        End Property

        ''' <summary>
        ''' The list is read when editors are customized. An empty list counts as "all multi-state
        ''' alarms", so the alarm link stays.
        ''' </summary>
        Private m_PropertyContainers As New List(Of IObjectPropertyContainer)
        Public ReadOnly Property PropertyContainers As List(Of IObjectPropertyContainer)
            Get
                Return m_PropertyContainers
            End Get
        End Property

        Sub New(application As GplApplication)
            m_Application = application
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

        End Sub

        Protected Overrides Sub OnPropertyEditorCustomizing(sender As Object, e As DynamicUIPropertyEditorCustomizingEventArgs)
            MyBase.OnPropertyEditorCustomizing(sender, e)
            ' Refines only customizations the base class kept; a base cancellation always stands.
            If Not e.Cancel Then
                Select Case True
                    Case TypeOf e.CustomizationHandler Is BacnetDynamicUIAlarmConfigureLinkCustomizationHandler
                        ' The link is shown only if the whole selection shares a multi-state alarm
                        ' configuration.
                        e.Cancel = Not AreAllMultiStateAlarms()
                    Case TypeOf e.CustomizationHandler Is BacnetDynamicUILookupTableCustomizationHandler
                        e.Cancel = True
                    Case TypeOf e.CustomizationHandler Is BacnetDynamicUIFormatLinkCustomizationHandler

                End Select
            End If
        End Sub
        ''' <summary>
        ''' Stops at the first container that is not an alarm provider, or whose AlarmProperty value
        ''' is not a BacnetMultiStateAlarmViewModel (a Nothing value also fails the TypeOf test).
        ''' </summary>
        Private Function AreAllMultiStateAlarms() As Boolean
            For Each poc As IObjectPropertyContainer In PropertyContainers
                If TypeOf poc IsNot IBacnetAlarmProvider OrElse TypeOf CType(poc, IBacnetAlarmProvider).AlarmProperty.Value IsNot BacnetMultiStateAlarmViewModel Then
                    Return False
                End If
            Next
            Return True
        End Function
    End Class
End Namespace
