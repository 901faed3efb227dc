Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports Braretix.Shared.Properties


Namespace UIGeneration

  ''' <summary>
  ''' Provides data for <see cref="IPropertyGroupStyler.Styled"/> event.
  ''' </summary>
  ''' <remarks></remarks>
  Public Class PropertyGroupStyledEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Backing field for <see cref="PropertyGroup"/>.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_PropertyGroup As PropertyGroup

    ''' <summary>
    ''' Backing field for <see cref="GroupControl"/>.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_GroupControl As Control

    ''' <summary>
    ''' Gets the styled <see cref="PropertyGroup"/>.
    ''' </summary>
    Public ReadOnly Property PropertyGroup As PropertyGroup
      Get
        Return m_PropertyGroup
      End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="Control"/> which represents the styled <see cref="PropertyGroup"/>.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GroupControl As Control
      Get
        Return m_GroupControl
      End Get
    End Property

    ''' <summary>
    ''' Create new instance of <see cref="PropertyGroupStyledEventArgs"/> class.
    ''' </summary>
    ''' <param name="propertyGroup">The styled <see cref="PropertyGroup"/>.</param>
    ''' <param name="groupControl">The <see cref="Control"/> which represents the styled <see cref="PropertyGroup"/>.</param>
    ''' <remarks></remarks>
    Public Sub New(propertyGroup As PropertyGroup, groupControl As Control)
      ' Both values are stored as given, without null checks. The properties are read-only, so
      ' every handler sees the group and control passed here.
      Me.m_PropertyGroup = propertyGroup
      Me.m_GroupControl = groupControl
    End Sub

  End Class
End Namespace
