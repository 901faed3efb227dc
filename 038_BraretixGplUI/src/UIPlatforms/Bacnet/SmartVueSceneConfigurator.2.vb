' Holds instance state and shared lookup tables for the scene configurator control, builds its
' designer components on construction and releases them on disposal.
Imports Braretix.Win
Imports System.ComponentModel
Imports Braretix.Win.Controls
Imports Braretix.Shared
Imports Braretix.Shared.Components
Imports Braretix.Network
Imports Braretix.Network.Data
Imports Infragistics.Win.UltraWinTree
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Gpl.Model
Imports Braretix.Gpl.UI.Utils
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports System.Drawing.Drawing2D


Namespace UIPlatforms.Bacnet
    Partial Public Class SmartVueSceneConfigurator
        Inherits ScalableUserControl

        'Required by the Windows Form Designer

        Private m_SelectAddedTreeNode As Boolean = True
        Private m_InvokeBeginEdit As Boolean = True
        Private m_RegisterNameChanges As New Dictionary(Of String, String)


        ''' <summary>
        ''' Eight fixed keys, built once and shared by every instance.
        ''' </summary>
        Private Shared _NoContextMenuKeys As New List(Of String)(New String() {
                "Scenes", "SpaceTempProps", "HumidityProps",
                "CO2Props", "OccupancyProps", "SharedOptions",
                "Registers", "CompilationErrors"
            })

        ''' <summary>
        ''' Indexes 0 to 14 map to steps rising from 1 to 100, e.g. index 5 gives 5; reading any
        ''' other key through the indexer throws.
        ''' </summary>
        Private Shared _IncrementSteps As New Dictionary(Of Integer, Double) From {
            {0, 1},
            {1, 1.25},
            {2, 2},
            {3, 2.5},
            {4, 3.33},
            {5, 5},
            {6, 6.66},
            {7, 10},
            {8, 12.5},
            {9, 20},
            {10, 25},
            {11, 33.33},
            {12, 50},
            {13, 66.66},
            {14, 100}
        }

        ''' <summary>
        ''' Field initializers above run before InitializeComponent is called here.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

        'UserControl overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Finally ensures the base class still disposes if releasing components throws.
            Try
                ' Skipped when called from finalization or when no components exist.
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

    End Class
End Namespace
