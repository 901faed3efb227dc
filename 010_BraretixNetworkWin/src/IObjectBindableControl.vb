''' <summary>
''' Defines the interface for a control which edits object properties.
''' </summary>
''' <remarks>
''' <para>
''' A property control edits object properties through the use of property wrappers such as 
''' <see cref="Shared.Properties.ObjectProperty"/> classes.
''' </para>
''' <para>
''' At the time being, empty string or whitespace char query is concidered as 
''' an invalid query. 
''' </para>
''' </remarks>
''' <seealso cref="IObjectTreeDisplayControl"></seealso>
''' <seealso cref="ISupportsValidation"></seealso>
''' <seealso cref="IPropertyContainerDisplayControl"></seealso>
Public Interface IObjectBindableControl

#Region "Properties"

    ''' <summary>
    ''' Gets or sets a value indicating whether the object of this property control is inherited 
    ''' from its parent control or not.
    ''' </summary>
    ''' <value>
    ''' <para>
    ''' When this parameter is <see langword="false"/> this property control can be bound 
    ''' to any property of a given object through the <see cref="ObjectToBind"/> and 
    ''' <see cref="ObjectQuery"/> parameters. 
    ''' </para>
    ''' <para>
    ''' When this parameter is <see langword="true"/>, this property control inherit from 
    ''' its parent control which means that its object and query parameters are set when this 
    ''' parent control is data bound to a given object with query.
    ''' </para>
    ''' <para>
    ''' It must be noted that inheriting modes can be chained inside a property control tree.
    ''' </para>
    ''' </value>
    ''' <remarks>
    ''' <para>
    ''' In a majority of cases, the <see cref="InheritObject"/> is <see langword="false" /> except 
    ''' for property controls that are explicity designed to inherit their object from 
    ''' their parent controls. This is the case if they are included in composite control 
    ''' with their own resources. In this case, such controls have relative queries so that 
    ''' their final display name is currently displayed.
    ''' </para>
    ''' <para>
    ''' The <see cref="InheritObject"/> property cannot be set if the control is currently 
    ''' bound. It is then up to the caller to verify that such a property is <see langword="false" /> 
    ''' before binding a control to value parameters.
    ''' </para>
    ''' </remarks>
    ''' <seealso cref="ObjectToBind">ObjectToBind property</seealso>
    ''' <seealso cref="ObjectQuery">ObjectQuery property</seealso>
    Property InheritObject() As Boolean

    ''' <summary>
    ''' Gets or sets the base object bound to this control.
    ''' </summary>
    Property ObjectToBind() As Object

    ''' <summary>
    ''' Gets or sets the query that designs the object to bind to this control.
    ''' </summary>
    ''' <remarks>
    ''' Empty query string means to bind the base object to this control.
    ''' </remarks>
    Property ObjectQuery() As String


    ''' <summary>
    ''' Indicates whether the value in editor is invalid.
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property IsInError() As Boolean

    ''' <summary>
    ''' Gets or sets the error provider for this control.
    ''' </summary>
    Property ErrorProvider() As ErrorProvider

    ''' <summary>
    ''' Indicates if this control should be visible or not form programmer perspective.
    ''' </summary>
    ''' <remarks></remarks>
    Property ProgrammerVisible() As Boolean


#End Region '/Properties

#Region "Methods"

    ''' <summary>
    ''' Saves changes to bound object.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' When called, this method saves changes to bound object and switch 
    ''' undergoing changes state to commited state.
    ''' </para>
    ''' </remarks>
    Sub [Save]()

    ''' <summary>
    ''' Retreats changes from undergoing change state.
    ''' </summary>
    Sub [Cancel]()

    ''' <summary>
    ''' Resfresh the value of all visible value editors withValue read from network.
    ''' </summary>
    ''' <remarks></remarks>
    Sub RefreshValue()

    ''' <summary>
    ''' Set a visibility parameter according to the programmer interface flag and by driving 
    ''' the visible/invisible state of visibility controls.
    ''' </summary>
    ''' <param name="visible">Indicates if programmer interface is shown or not</param>
    ''' <param name="modifyControlVisibility">Indicates if the visibility of controls must be directly driven 
    ''' by the value of visible parameter when the control is shown</param>
    ''' <remarks></remarks>
    Sub SetProgrammerVisible(visible As System.Boolean, modifyControlVisibility As System.Boolean)

#End Region '/Methods

End Interface
