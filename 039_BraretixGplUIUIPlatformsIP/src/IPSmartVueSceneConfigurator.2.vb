' Holds the shared and per-instance state of a scalable user control, builds its designer-made
' controls at construction, and releases its designer components on disposal before handing off to
' the base class.
#Region "Imports"

Imports System.Windows.Forms

Imports Braretix.Shared.v1.Model.Enums

Imports Braretix.Shared.v1.Device
Imports Braretix.Shared.v1.Device.Configuration
Imports Braretix.Shared.v1.Device.Configuration.Actions
Imports System
Imports System.Linq

#End Region 'Imports

''' <summary>
''' Interface de configuration du Reconfigurateur de Scene pour les produit IP
''' </summary>
''' <remarks></remarks> 
Partial Public Class IPSmartVueSceneConfigurator
    Inherits Braretix.Win.Controls.ScalableUserControl

#Region "Declarations"

    'Requise par le Concepteur Windows Form

    Private WithEvents m_DrawFilter As New Braretix.Gpl.UI.Utils.TreeViewDrawFilter


    Private m_SelectAddedTreeNode As Boolean = True
    Private m_InvokeBeginEdit As Boolean = True

    Private m_RegisterNameChanges As New Dictionary(Of String, String)

    Private m_UIGenerator As New Braretix.Network.Win.UIGeneration.DynamicUIBuilder

    ''' <summary>
    ''' Shared by every instance and filled once with nine fixed key strings.
    ''' </summary>
    Private Shared _NoContextMenuKeys As New List(Of String)(New String() {"Scenes", "ModuleOptions", "SpaceTempProps", "HumidityProps", "CO2Props", "OccupancyProps", "SharedOptions", "Registers", "CompilationErrors"})

    ''' <summary>
    ''' Maps indexes 0 to 14 to rising values from 1.0 to 100.0; for example, index 4 gives 3.33.
    ''' </summary>
    Private Shared _IncrementSteps As New Dictionary(Of Integer, Double) From {{0, 1.0}, {1, 1.25}, {2, 2.0}, {3, 2.5}, {4, 3.33}, {5, 5.0}, {6, 6.66}, {7, 10.0}, {8, 12.5}, {9, 20.0}, {10, 25.0}, {11, 33.33}, {12, 50.0}, {13, 66.66}, {14, 100.0}}

#End Region

    ''' <summary>
    ''' InitializeComponent runs first so the designer-created controls exist before anything else
    ''' touches them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are disposed only on an explicit dispose, and only when the container was
            ' created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sitting in Finally, the base Dispose still runs if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
