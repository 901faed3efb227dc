' Declares the constructor, the disposal override and the fields of a Windows Forms user control,
' including two shared lookup tables that every instance of the control uses.
Imports System.ComponentModel

Imports RALNEZO.Shared.v1
Imports RALNEZO.Gpl.Model

Namespace UIPlatforms.ShortStack
Partial Public Class SmartVueSceneConfigurator
  Inherits System.Windows.Forms.UserControl

  'Required by the Windows Form Designer

  Private MaximumEnumerationMembers As Integer = 15
  Private m_SelectAddedTreeNode As Boolean = True
  Private m_InvokeBeginEdit As Boolean = True
  Private m_RegisterNameChanges As New Dictionary(Of String, String)
  Private Shared _NoContextMenuKeys As New List(Of String) From {"Scenes", "SpaceTempProps", "HumidityProps", "CO2Props", "MotionProps", "SharedOptions", "Registers", "CompilationErrors"}
  ''' <summary>
  ''' Fifteen indexes, 0 through 14, map to step sizes rising from 1 to 100.
  ''' </summary>
  Private Shared _IncrementSteps As New Dictionary(Of Integer, Double) From {{0, 1}, {1, 1.25}, {2, 2}, {3, 2.5}, {4, 3.33}, {5, 5}, {6, 6.66}, {7, 10}, {8, 12.5}, {9, 20}, {10, 25}, {11, 33.33}, {12, 50}, {13, 66.66}, {14, 100}}

  Public Sub New()
    InitializeComponent()
  End Sub

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      ' Components are released only on an explicit Dispose, not during finalization, and the
      ' container may be Nothing.
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      ' Sits in Finally so the base control is disposed even if releasing the components throws.
      MyBase.Dispose(disposing)
    End Try
  End Sub

End Class
End Namespace
