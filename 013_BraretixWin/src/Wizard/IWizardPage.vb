Namespace Wizard
''' <summary>
''' Defines the interface that must view content in the wizard component
''' </summary>
Public Interface IWizardPage
    ''' <summary>
    ''' Gets / Sets the wizard in which the view is included
    ''' </summary>
    ''' <returns>The wizard in which the view is included</returns>
    Property Wizard As WizardManager

    ''' <summary>
    ''' Gets view title
    ''' </summary>
    ''' <returns>The view title</returns>
    ReadOnly Property PageDescription() As String

    ''' <summary>
    ''' Gets Step summary
    ''' </summary>
    ''' <returns>Step summary</returns>
    ReadOnly Property MapDescription() As String


    ''' <summary>
    ''' Gets view icon
    ''' </summary>
    ''' <returns>an image representing the step icon</returns>
    ReadOnly Property PageImage() As Image

    Property PageMapIcon() As Image

    ''' <summary>
    ''' Gets the page control to display in wizard panel
    ''' </summary>
    ''' <returns>A control</returns>
    ReadOnly Property ControlToDisplay() As Control

    ''' <summary>
    ''' Gets whether the page can be shown
    ''' </summary>
    ''' <returns>
    ''' True if can be shown
    ''' </returns>
    ReadOnly Property CanBeShown() As Boolean

    ''' <summary>
    ''' Activates the view
    ''' </summary>
    Sub ShowPage()

    ''' <summary>
    ''' Gets whether the current view can be cancelled
    ''' </summary>
    ''' <returns>
    ''' True if the current page can be cancelled
    ''' </returns>
    Function CanCancel() As Boolean

    ''' <summary>
    ''' Gets whether the current view can move to another view, but has no have effect
    ''' </summary>
    ''' <returns>
    ''' True if the current page can move
    ''' </returns>
    Function CanChangePage(ByVal direction As PageChangeDirection) As Boolean

End Interface
End Namespace
