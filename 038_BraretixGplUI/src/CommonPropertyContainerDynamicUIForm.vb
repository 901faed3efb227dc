Imports Braretix.Gpl.UI.UIPlatforms.Common.Configuration.ObjectTree

Public Class CommonPropertyContainerDynamicUIForm
    Inherits Braretix.Network.Win.PropertyContainerDynamicUIForm


    Private m_Application As GplApplication = Nothing

#Region " Properties "


    Protected Shadows ReadOnly Property DynamicUIControl() As CommonPropertyContainerDynamicUI
        Get
            ' Valid only because InstanciateDynamicUIControl below creates the derived control
            ' type.
            Return DirectCast(MyBase.DynamicUIControl, CommonPropertyContainerDynamicUI)
        End Get
    End Property

    ''' <summary>
    ''' Defines the Application that will be associated to the displayable properties collection, for converter instanciation.
    ''' </summary>
    ''' <remarks>The property is not checked because it can be insered in dynamic UI.</remarks>
    Public Property Application() As GplApplication
        Get
            Return m_Application
        End Get
        Set(ByVal value As GplApplication)
            m_Application = value
        End Set
    End Property

#End Region

#Region " Dynamic UI Control Creation "

    Protected Overrides Function CreateDynamicUIControl() As Braretix.Network.Win.ObjectTree.PropertyContainerDynamicUI
        ' The base result is cast, so InstanciateDynamicUIControl must keep returning a
        ' CommonPropertyContainerDynamicUI or this throws InvalidCastException. Application is
        ' read once here, so it must be set before the control is created.
        Dim dynamicUI As CommonPropertyContainerDynamicUI = DirectCast(MyBase.CreateDynamicUIControl(), CommonPropertyContainerDynamicUI)
        dynamicUI.Application = Me.Application
        Return dynamicUI
    End Function

    Protected Overrides Function InstanciateDynamicUIControl() As Braretix.Network.Win.ObjectTree.PropertyContainerDynamicUI
        Return New CommonPropertyContainerDynamicUI
    End Function

#End Region

End Class
