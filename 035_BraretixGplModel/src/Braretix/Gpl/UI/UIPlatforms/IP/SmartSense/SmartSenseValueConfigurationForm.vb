' Edits a SmartSenseValue through the property UI built by CommonPropertyContainerDynamicUIForm,
' exposing the base Container as a typed Value. SetContainer rejects any other object type. When
' the base builds the dynamic UI, the form hooks editor creation so the category editor can be
' made read-only, then adds two SmartSense customization handlers. On Load it links the dialog's
' help button to a topic in the application help file.
Imports Braretix.Gpl.Model
Imports System.Windows.Forms
Imports System.Drawing
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Settings
Imports Braretix.Shared.ExceptionHandling
Imports Braretix.Network.Win
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense

Namespace Global.Braretix.Gpl.UI.UIPlatforms.IP.SmartSense
''' <summary>
''' Dialog for editing a SmartSenseValue; FreezeCategory disables the category editor.
''' </summary>
Public Class SmartSenseValueConfigurationForm
    Inherits CommonPropertyContainerDynamicUIForm

#Region "Display Options"
    ''' <summary>
    ''' Defaults to False, so the category stays editable unless a caller sets this before the
    ''' editors are built.
    ''' </summary>
    Private m_FreezeCategory As Boolean
    Public Property FreezeCategory As Boolean
        Get
            Return m_FreezeCategory
        End Get
        Set(value As Boolean)
            m_FreezeCategory = value
        End Set
    End Property
#End Region

#Region "Properties"
    ''' <summary>
    ''' Overloads hides the base member of the same name. Any non-null object stored in Container
    ''' that is not a SmartSenseValue is refused by SetContainer.
    ''' </summary>
    Public Overloads Property Value() As SmartSenseValue
        Get
            Return Container
        End Get
        Set(ByVal newValue As SmartSenseValue)
            Container = newValue
        End Set
    End Property
#End Region

#Region "Constructor"

    Public Sub New()
        ' Sets no MinimumSize, unlike the schedule dialogs.
        AutoSizeWhenBuilt = True
    End Sub

#End Region

    ''' <summary>
    ''' Nothing passes the check, so the container can be cleared. For this class, a wrong type
    ''' throws "Only objects of type SmartSenseValue can be specified as
    ''' SmartSenseValueConfigurationForm's container".
    ''' </summary>
    Protected Overrides Sub SetContainer(container As [Shared].Properties.IObjectPropertyContainer)
        If container IsNot Nothing AndAlso Not TypeOf container Is SmartSenseValue Then
            Throw New ArgumentException(String.Format("Only objects of type {0} can be specified as {1}'s container",
                                               GetType(SmartSenseValue).Name,
                                               MyBase.GetType().Name))
        Else
            MyBase.SetContainer(container)
        End If
    End Sub

    ''' <summary>
    ''' With ShowHelpOnHelpButtonClicked set, clicking the title-bar help button opens the
    ''' GetHelpKey topic from the file path returned by GplApplication.GetHelpFileNamePath.
    ''' </summary>
    Private Sub SmartSenseValueConfigurationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Help Configuration
        HelpProvider1.SetHelpKeyword(Me, GetHelpKey)
        HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
        HelpProvider1.ShowHelpOnHelpButtonClicked = True
        HelpProvider1.HelpNamespace = GplApplication.GetHelpFileNamePath()
        HelpButton = True
    End Sub

    Protected Overrides Function CreateDynamicUIControl() As PropertyContainerDynamicUI
        ' The handler is attached to every dynamic UI this form creates.
        Dim dynamicUI As PropertyContainerDynamicUI = MyBase.CreateDynamicUIControl()
        ' The lambda captures Me, so it reads the form's current FreezeCategory and Value each
        ' time it runs.
        AddHandler dynamicUI.Builder.EditorCreator.EditorCreated, Sub(s As Object, e As EditorCreatedEventArgs)
                                                                      ' FreezeCategory and Value are read when each editor
                                                                      ' is created, so a change made after the editors
                                                                      ' exist does not reach them. The match is by
                                                                      ' reference to Value.Category.
                                                                      If FreezeCategory AndAlso e.Property Is Me.Value.Category Then
                                                                          e.Editor.DisplayMode = PropertyEditorDisplayMode.Readonly
                                                                      End If
                                                                  End Sub
        Return dynamicUI
    End Function

    Protected Overrides Sub RegisterDynamicUICustomizationHandlers(ByVal dynamicUIControl As PropertyContainerDynamicUI)
        ' Base handlers are registered first, then the two SmartSense handlers, in this order.
        MyBase.RegisterDynamicUICustomizationHandlers(dynamicUIControl)
        ' Both SmartSense handlers get the same dynamicUIControl that the base handlers were
        ' registered on.
        dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseValueCustomizationHandler(dynamicUIControl))
        dynamicUIControl.UICustomizationHandlers.Add(New IPDynamicUISmartSenseEnumValueConfigureLinkCustomizationHandler(dynamicUIControl))
    End Sub

    ''' <summary>
    ''' A fixed string that HelpNavigator.TopicId treats as a topic ID, not a keyword search.
    ''' </summary>
    Private Function GetHelpKey() As String
        Return "2203"
    End Function

End Class
End Namespace
