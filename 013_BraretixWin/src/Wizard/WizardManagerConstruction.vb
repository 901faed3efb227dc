' The constructor creates every field the partial WizardManager uses, from the page list to each
' panel, button, label and picture box, and sets the default colours before calling
' InitializeComponents, so all of them exist when it runs.
Imports System.ComponentModel

Namespace Wizard

    Partial Public Class WizardManager

#Region "Constructors"

        ''' <summary>
        ''' Builds the title bar, map, pages panel and buttons bar, laid out by
        ''' InitializeComponents, and shows them in the parent control when one is given.
        ''' </summary>
        Public Sub New(ByVal parentControl As Control)
            Me.m_Pages = New List(Of IWizardPage)
            ' ReadOnlyCollection wraps m_Pages rather than copying it, so pages added to the list
            ' later show up here while callers cannot change the collection.
            Me.m_ExposedPages = New ObjectModel.ReadOnlyCollection(Of IWizardPage)(Me.m_Pages)
            ' A value of -1 marks that no page is active yet.
            Me.m_ActivePageIndex = -1

            Me.m_PagesPanel = New Panel
            Me.m_ButtonsBar = New Panel
            Me.m_SeparatorPanel = New Panel
            Me.m_PreviousButton = New Button
            Me.m_NextButton = New Button
            Me.m_CancelButton = New Button
            Me.m_TitleBarPanel = New Panel
            Me.m_MapPanel = New Panel
            Me.m_MapLayout = New TableLayoutPanel
            Me.m_MapCurrentPageImage = New PictureBox
            Me.m_MapLabels = New List(Of Label)
            Me.m_MapSeparatorPanel = New Panel
            Me.m_TitleLabel = New Label
            Me.m_RightLogoImage = New PictureBox
            Me.m_PageDescriptionLabel = New Label
            Me.m_PageImage = New PictureBox

            Me.m_MapForeColor = Color.Black
            Me.m_RightImageScalingFactor = New SizeF(1, 1)
            Me.m_FirstTitleColor = Color.White
            Me.m_SecondTitleColor = Color.Empty
            Me.m_TitleGradientDirection = Drawing2D.LinearGradientMode.Vertical
            Me.m_RaiseCloseEventOnCancel = True

            Me.InitializeComponents()

            ' With Nothing, the controls are built but not placed in any parent here.
            If parentControl IsNot Nothing Then Me.SetParentControl(parentControl)
        End Sub

#End Region

    End Class

End Namespace
