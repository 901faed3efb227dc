Imports Braretix.Gpl.UI.UIPlatforms.Bacnet
Imports Braretix.Gpl.Model.Objects.Common.Base
Imports Braretix.Gpl.Model.Objects.Common
Imports Braretix.Gpl.Model.Objects.Common.Interfaces.ValueObjects
Imports Braretix.Gpl.Model.Objects.Common.ValueObjects
Imports Braretix.Gpl.UI.UIPlatforms.Bacnet.Models.Enums
Imports Braretix.Network.Win
Imports Braretix.Network.Data
Imports Braretix.Gpl.Model.Objects.Templates

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

    'The following declaration is used by the designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents utabDynamicUI As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    ''' <summary>
    ''' Network.Win is found by searching outward through the enclosing namespaces until
    ''' Braretix.Network.Win matches. A Network namespace declared nearer in would capture this name
    ''' instead.
    ''' </summary>
    Friend WithEvents epeIncrement As Network.Win.EnumPropertyEditor

    ''' <summary>
    ''' A Const is substituted at each use when compiling. Private keeps it inside this class and
    ''' its other partial declarations, so changing the 15 needs only a rebuild of this project.
    ''' </summary>
    Private Const MaximumEnumerationMembers As Integer = 15
    Private m_Application As GplApplication
    ''' <summary>
    ''' Model here, like Model and Utils below, resolves through the enclosing namespaces in the
    ''' same way, so the same capture rule applies.
    ''' </summary>
    Private m_Resource As Model.Configuration.IP.IPSmartVueModuleResource

    Private m_InitializingControls As Boolean

    ''' <summary>
    ''' Nothing until assigned. Any read must come after the assignment or check for Nothing.
    ''' </summary>
    Private m_CompilationOutput As Model.Configuration.Common.SmartVueCompilationOutput
    Private m_RegisterNamesHasChanged As Boolean

#Region " Private Variables "
    ''' <summary>
    ''' Starts False like the flags above.
    ''' </summary>
    Private _invokeSetProgrammerVisible As Boolean
#End Region 'Private Variables
End Class
