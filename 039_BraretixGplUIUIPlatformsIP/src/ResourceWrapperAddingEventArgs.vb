' Carries the resource wrapper that is about to be added. Setting the inherited Cancel flag lets a
' handler veto the addition.
Imports System.ComponentModel
Imports Braretix.Gpl.UI.UIPlatforms.ResourceViewers

Public Class ResourceWrapperAddingEventArgs
    Inherits CancelEventArgs

#Region "Fields"

    Private m_ResourceWrapper As ResourceWrapper

#End Region

#Region "Properties"

    Public ReadOnly Property ResourceWrapper As ResourceWrapper
        Get
            Return m_ResourceWrapper
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(resourceWrapper As ResourceWrapper)
        ' The wrapper is set only here and is exposed read-only afterwards.
        Me.m_ResourceWrapper = resourceWrapper
    End Sub

#End Region

End Class
