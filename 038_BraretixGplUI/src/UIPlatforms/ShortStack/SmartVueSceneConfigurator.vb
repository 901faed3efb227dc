' Holds the designer-declared controls and private state of a Windows Forms user control that
' configures SmartVue scenes on the ShortStack platform. Most fields are property editors, labels
' and Infragistics tab pages that the designer wires up. The last five fields form shared state
' that all members of the partial class can read and write: a module resource, an application
' object, an initializing flag, the latest compilation output and a flag for changed register
' names.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.ShortStack
Imports Braretix.Gpl.Model.Enums.Configuration.Common
Imports Braretix.Gpl.Model.Enums.Configuration.ShortStack
Imports Braretix.Gpl.UI.Controls.ComboBoxes.Scenes
Imports Braretix.Gpl.UI.Utils
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.Model.Enums.Configuration.Common.SmartVueEnumType
Imports Braretix.Gpl.Graphics.Enums
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabControl
Imports NLog
Imports Braretix.Gpl.UI.UserInterfaces
Imports Braretix.Gpl.UI.Controls.ComboBoxes.Scenes.SmartVueSceneMode
Imports Braretix.Network.Win
Imports Braretix.Gpl.Info.IO
Imports Braretix.Gpl.Model.IO.Configuration.ShortStack
Imports Braretix.Gpl.UI.UserInterfaces.Dialogs
Imports Braretix.Gpl.Model.Configuration.Common.SmartVueEnum
Imports Braretix.Gpl.Model.Configuration.Common.SmartVueCompilationError
Imports Braretix.Gpl.Model.Configuration.Common.SmartVueRegister
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.Common.SmartVueCondition

Namespace UIPlatforms.ShortStack
''' <summary>Control for SmartVue Platform Scene Configurator</summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class SmartVueSceneConfigurator
    Inherits System.Windows.Forms.UserControl

    ' Required by the Control Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Each WithEvents field lets methods attach to its events through Handles clauses. Assigning a
    ''' new control to the field moves those handlers from the old instance to the new one. Friend
    ''' access exposes these fields to other code in the same assembly, not only to this class.
    ''' </summary>
    Friend WithEvents EnumPropertyEditor13 As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EnumPropertyEditor12 As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents utabEditDateTime As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents epeEditDateTimeTextSection As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents BooleanPropertyEditor16 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents tpeEditDateTimeSceneText As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents BooleanPropertyEditor17 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents epeEditDateTimeConditions As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents EnumPropertyEditor1 As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeEditDateTimeFormats As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents BooleanPropertyEditor18 As Braretix.Network.Win.BooleanPropertyEditor
    Friend WithEvents epeEditDateTimeRegisters As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents lblAllowNull As System.Windows.Forms.Label
    Friend WithEvents bpeAllowNull As Braretix.Network.Win.BooleanPropertyEditor
    ''' <summary>
    ''' The minimum and maximum send-time editors are separate numeric editors, so nothing in these
    ''' declarations keeps the minimum at or below the maximum.
    ''' </summary>
    Friend WithEvents npeCovMinSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents npeCovMaxSendTime As Braretix.Network.Win.NumericPropertyEditor
    Friend WithEvents lblLonworksProps As System.Windows.Forms.Label
    ''' <summary>
    ''' Four fields share the SmartVueLonworksObjectPropertyEditor type, so each one needs its own
    ''' instance and its own event handling.
    ''' </summary>
    Friend WithEvents valueRegisterLonworksObject As SmartVueLonworksObjectPropertyEditor
    Friend WithEvents enumRegisterLonworksObject As SmartVueLonworksObjectPropertyEditor
    Friend WithEvents delayRegisterLonworksObject As SmartVueLonworksObjectPropertyEditor
    Friend WithEvents validityRegisterLonworksObject As SmartVueLonworksObjectPropertyEditor
    Friend WithEvents uTabInputProps As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ogbInputProps As Braretix.Network.Win.ObjectGroupBox
    Friend WithEvents tpeInputName As Braretix.Network.Win.TextPropertyEditor
    Friend WithEvents epeSmartVueModelType As Braretix.Network.Win.EnumPropertyEditor
    Friend WithEvents epeIncrement As Braretix.Network.Win.EnumPropertyEditor

#Region " Declarations "

    ''' <summary>
    ''' The field starts as Nothing, so code that reads it before assignment must expect a null
    ''' resource.
    ''' </summary>
    Private m_Resource As ShortStackSmartVueModuleResource
    ''' <summary>
    ''' The field starts as Nothing, so code must assign it before calling any member on it.
    ''' </summary>
    Private m_Application As GplApplication

    ''' <summary>
    ''' A Boolean field starts as False, so the control does not count as initializing until code
    ''' explicitly sets this flag to True.
    ''' </summary>
    Private m_InitializingControls As Boolean

    ''' <summary>
    ''' The field starts as Nothing, and it stays that way until compilation output is stored, so
    ''' readers must handle the case where there is no output.
    ''' </summary>
    Private m_CompilationOutput As SmartVueCompilationOutput
    ''' <summary>
    ''' The field starts as False, so register names count as unchanged until code sets the flag.
    ''' </summary>
    Private m_RegisterNamesHasChanged As Boolean

#End Region

End Class
End Namespace
