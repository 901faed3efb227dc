' Declares a designer-generated user control's single event-wired enum property editor and its
' private state fields, none of which has an initializer, so each starts at its type's default
' value.
Imports System.ComponentModel
Imports RALNEZO.Gpl.Model
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Infragistics.Win.UltraWinTabControl
Imports Braretix.Gpl.Model.Network
Imports Braretix.Gpl.Model.Network.SmartVue
Imports Braretix.Gpl.Model.Framework
Imports Braretix.Gpl.Model.Framework.Extensions
Imports Braretix.Gpl.Model.Configuration.Native
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.HardwareDefinition
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win
Imports Braretix.Gpl.Properties
Imports Braretix.Gpl.Model.Configuration.Common
Imports System.ComponentModel.Design
Imports Braretix.Win
Imports Infragistics.Win.UltraWinEditors
Imports Braretix.Network.Win
Imports Microsoft.VisualBasic.CompilerServices
Imports Braretix.Gpl.UI.Utils
Imports Infragistics.Win.Misc
Imports Braretix.Gpl.Model.Project
Imports Braretix.Network.Win.Services

Namespace UIPlatforms.Bacnet

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class SmartVueSceneConfigurator
        Inherits Braretix.Win.Controls.ScalableUserControl

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Declared WithEvents, so any Handles clauses bound to this field follow whichever editor
        ''' instance is assigned to it.
        ''' </summary>
        Friend WithEvents epeIncrement As Braretix.Network.Win.EnumPropertyEditor

#Region " Private Fields "

        ''' <summary>
        ''' Being a Const, the value 15 is fixed at compile time and cannot vary per instance.
        ''' </summary>
        Private Const MaximumEnumerationMembers As Integer = 15

        ''' <summary>
        ''' Has no initializer, so it is Nothing until assigned.
        ''' </summary>
        Private m_Application As GplApplication
        ''' <summary>
        ''' This stays Nothing until assigned. The type is written with a partial namespace path
        ''' that resolves through the imported Braretix.Gpl namespaces.
        ''' </summary>
        Private m_Resource As Model.Configuration.Bacnet.BacnetSmartVueModuleResource
        ''' <summary>
        ''' Boolean fields default to False, so the control does not count as initializing until
        ''' this is set.
        ''' </summary>
        Private m_InitializingControls As Boolean

        Private m_CompilationOutput As SmartVueCompilationOutput

        ''' <summary>
        ''' Starts False, meaning no register-name change is recorded until set.
        ''' </summary>
        Private m_RegisterNamesHasChanged As Boolean
        Private _invokeSetProgrammerVisible As Boolean
#End Region

    End Class

End Namespace
