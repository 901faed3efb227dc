' Shows a dialog that edits a list of object properties supplied by the caller as one generated
' property editor, and makes hidden properties visible while it is open. On load, the form saves
' the properties, records their Browsable state, forces them visible and builds the dynamic UI.
' When activated, the form sizes itself to the editor. OK saves the properties and Cancel cancels
' them, and both then recompile the SmartSense configuration if needed. Closing puts back the
' recorded Browsable state.
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win
Imports System.ComponentModel
Imports Braretix.Gpl.UI

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
Public Class SmartSenseReferenceSelectionForm
    Inherits ObjectForm

#Region "Fields"

    Private m_Application As GplApplication
    Private m_TreeManager As DisplayableObjectTreeManager
    ''' <summary>
    ''' Optional hook that receives the new dynamic UI in BuildUI before the container is assigned,
    ''' so callers can register customization handlers.
    ''' </summary>
    Private m_UICustomizationHandlersRegistrationCallback As Action(Of PropertyContainerDynamicUI)
    Private m_ReferenceHolderProperties As New List(Of ObjectProperty)
    ''' <summary>
    ''' Holds the Browsable value each property had before EnsureBrowsableProperties changed it. A
    ''' property with no BrowsableAttribute is recorded as True.
    ''' </summary>
    Private m_InitialBrowsableState As New Dictionary(Of ObjectProperty, Boolean)
    Private m_dynamicUIControl As CommonPropertyContainerDynamicUI
    ''' <summary>
    ''' Holds the client size last applied by the Activated handler. It starts at 0 by 0.
    ''' </summary>
    Private m_ClientSize As Size
#End Region

#Region "Properties"

    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

    Public Property TreeManager() As DisplayableObjectTreeManager
        Get
            Return m_TreeManager
        End Get
        Set(ByVal value As DisplayableObjectTreeManager)
            m_TreeManager = value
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

    ''' <summary>
    ''' The reference is read-only, but the list can be changed. Callers fill it before the form
    ''' loads, because Load reads it.
    ''' </summary>
    Public ReadOnly Property ReferenceHolderProperties() As List(Of ObjectProperty)
        Get
            Return m_ReferenceHolderProperties
        End Get
    End Property

#End Region

#Region "Form Events"

    ''' <summary>
    ''' The order matters. The properties are saved, then made browsable, and only then is the
    ''' editor generated, so the hidden properties are built into it.
    ''' </summary>
    Private Sub SmartSenseReferenceSelectionForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SaveChanges()
        EnsureBrowsableProperties()
        BuildUI()
    End Sub

    Private Sub SmartSenseReferenceSelectionForm_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Needs BuildUI to have run, with at least one child in the dynamic UI. For example, a
        ' preferred size of 400 by 300 and a 40-pixel button panel give a client area of 400 by
        ' 340.
        Dim cSize = New Size(m_dynamicUIControl.Controls(0).PreferredSize.Width, m_dynamicUIControl.Controls(0).PreferredSize.Height + pnlButtons.Height)
        ' Later activations resize only if the preferred size has changed since the last resize.
        If (m_ClientSize <> cSize) Then
            ' AutoScroll stays off while ClientSize changes and is turned back on afterwards.
            DirectCast(m_dynamicUIControl.Controls(0), System.Windows.Forms.ScrollableControl).AutoScroll = False
            ClientSize = cSize
            m_ClientSize = cSize
            DirectCast(m_dynamicUIControl.Controls(0), System.Windows.Forms.ScrollableControl).AutoScroll = True
        End If
    End Sub

    Private Sub SmartSenseReferenceSelectionForm_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' Runs however the dialog closes, so the Browsable attributes are always put back.
        RestorePropertiesInitialBrowsableState()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' While the inherited error flag is set, the click does nothing and the dialog stays open.
        If Not IsInError Then
            SaveChanges()
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        CancelChanges()
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' The form never calls this itself; the owner calls it to point the help button at a topic ID
    ''' in the application's help file.
    ''' </summary>
    Public Sub ConfigureHelp(helpKeywordTopicId As String)
        HelpProvider1.SetHelpKeyword(Me, helpKeywordTopicId)
        HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        HelpProvider1.ShowHelpOnHelpButtonClicked = True
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        HelpButton = True
    End Sub

    ''' <summary>
    ''' Make sure that all specified object properties are visible. This is the case for instance
    ''' for sensor's custom properties
    ''' </summary>
    Public Sub EnsureBrowsableProperties()
        ' Cleared first so keys from an earlier call cannot collide. A property listed twice would
        ' still make Add throw.
        m_InitialBrowsableState.Clear()
        For Each prop As ObjectProperty In ReferenceHolderProperties
            Dim initialBrowsable As Boolean = True
            Dim attrib = prop.GetAttribute(Of BrowsableAttribute)()
            If attrib IsNot Nothing Then
                initialBrowsable = attrib.Browsable
            End If
            m_InitialBrowsableState.Add(prop, initialBrowsable)

            ' Only hidden properties get a new attribute; visible ones are recorded but left
            ' unchanged.
            If Not initialBrowsable Then
                ' Set the custom property browsable
                prop.AddAttribute(New BrowsableAttribute(True))
            End If
        Next
    End Sub

    Public Sub RestorePropertiesInitialBrowsableState()
        ' Every recorded property gets an explicit attribute, including ones that had none and
        ' were recorded as True.
        For Each pair As KeyValuePair(Of ObjectProperty, Boolean) In m_InitialBrowsableState
            ' Restore the initial browsable value
            pair.Key.AddAttribute(New BrowsableAttribute(pair.Value))
        Next
        ' Clearing makes a repeated call do nothing.
        m_InitialBrowsableState.Clear()
    End Sub

    Private Sub SaveChanges()
        For Each Prop As ObjectProperty In ReferenceHolderProperties
            Prop.Save()
        Next

        ' compile copnfiguration in case new devices are composed in the general configuration
        Dim resource = SmartSenseCommonResource.GetSmartSenseCommonResource(Application?.ProjectManager?.Project?.ResourceManager)
        If resource IsNot Nothing AndAlso resource.ConfigurationCompilationManager IsNot Nothing Then
            resource.ConfigurationCompilationManager.CompileConfigurationIfNeeded()
        End If
    End Sub

    Private Sub CancelChanges()
        ' Works like SaveChanges but calls Cancel, and it still recompiles afterwards.
        For Each Prop As ObjectProperty In ReferenceHolderProperties
            Prop.Cancel()
        Next

        ' compile copnfiguration in case new devices are composed in the general configuration
        Dim resource = SmartSenseCommonResource.GetSmartSenseCommonResource(Application?.ProjectManager?.Project?.ResourceManager)
        If resource IsNot Nothing AndAlso resource.ConfigurationCompilationManager IsNot Nothing Then
            resource.ConfigurationCompilationManager.CompileConfigurationIfNeeded()
        End If
    End Sub

    Private Sub BuildUI()
        ' Disposes any editor from an earlier build so controls do not pile up in the panel.
        DisposeUI()

        ' Build the dynamic UI
        m_dynamicUIControl = New CommonPropertyContainerDynamicUI

        m_dynamicUIControl.Application = Application
        m_dynamicUIControl.TreeManager = TreeManager

        If UICustomizationHandlersRegistrationCallback IsNot Nothing Then
            UICustomizationHandlersRegistrationCallback.Invoke(m_dynamicUIControl)
        End If

        Dim referenceComponent As New [Shared].Properties.Component

        With referenceComponent.Name
            ' Hides the component's own Name so that only the reference properties appear.
            .AddAttribute(New BrowsableAttribute(False))
        End With

        ' Wraps the whole list in a single property in the Configuration category; the handler
        ' below expands it.
        Dim refHolderContainer As New GenericProperty(Of List(Of ObjectProperty))(Me, "dummy", ReferenceHolderProperties)
        With refHolderContainer
            .AddAttribute(New CategoryAttribute("Configuration"))
        End With
        referenceComponent.AddProperty(refHolderContainer)


        ' When the builder generates the group that holds the wrapper, the group's contents are
        ' replaced with the wrapper's individual properties. Each reference holder then gets its
        ' own editor instead of one entry for the whole list.
        AddHandler m_dynamicUIControl.Builder.PropertyContainerBuilder.PropertyGroupGenerating, Sub(s, e)
                                                                                                    If e.ListOfProperties.Contains(refHolderContainer) Then
                                                                                                        e.ListOfProperties.Clear()
                                                                                                        For Each objProperty As ObjectProperty In refHolderContainer.Value
                                                                                                            e.ListOfProperties.Add(objProperty)
                                                                                                        Next
                                                                                                    End If
                                                                                                End Sub

        m_dynamicUIControl.Dock = DockStyle.Fill
        pnlDynamicUI.Controls.Add(m_dynamicUIControl)

        ' Assigned last, after the handler, the docking and the panel placement are set up.
        m_dynamicUIControl.PropertyContainer = referenceComponent
    End Sub

    Private Sub DisposeUI()
        ' ToArray takes a snapshot because disposing a control removes it from the panel's
        ' collection.
        For Each ctrl As Control In pnlDynamicUI.Controls.OfType(Of Control).ToArray()
            ctrl.Dispose()
        Next
    End Sub


#End Region

End Class
End Namespace
