Imports System
Imports System.ComponentModel
Imports Braretix.Shared.Tools
Imports Braretix.Win.Forms
Imports System.Diagnostics
Imports DSTx = Braretix.Shared.Tools.Shared
Imports System.Windows.Forms
Imports Braretix.Shared.Controls


Public Class ObjectForm
    Inherits ScalableForm
    Implements IObjectBindableControl

    Private m_ObjectToBind As Object
    Private m_InheritObject As Boolean = True
    Private m_ObjectQuery As String = String.Empty
    Private m_ErrorProvider As ErrorProvider

    <Category("Braretix")> _
    <DefaultValue(True)> _
    <Description("Indicates whether the control will inherit the bindable object from its parent.")> _
    Public Property InheritObject() As Boolean Implements IObjectBindableControl.InheritObject
        Get
            Return Me.m_InheritObject
        End Get
        Set(ByVal Value As Boolean)
            Me.m_InheritObject = Value
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public Property ObjectToBind() As Object Implements IObjectBindableControl.ObjectToBind
        Get
            Return Me.m_ObjectToBind
        End Get
        Set(ByVal Value As Object)
            ' The query is applied to the incoming value, so the stored object is the query
            ' result. Changing ObjectQuery later does not rebind; it only takes effect on the next
            ' assignment.
            If Not String.IsNullOrEmpty(Me.m_ObjectQuery) Then
                Me.m_ObjectToBind = ObjectTools.GetObjectFromQuery(Value, Me.m_ObjectQuery)
            Else
                Me.m_ObjectToBind = Value
            End If

            ' Runs on every assignment, including Nothing, so children always receive the resolved
            ' object rather than the raw value.
            ObjectBindingHelper.DistributeObjectToChildren(Me, Me.m_ObjectToBind)
        End Set
    End Property

    <Description("Indicates the object query to perform from a parent object to obtain the object to load. The parent object must be an object like an ObjectPanel that distributes an object to its children.An empty query will keep the object from the parent.")> _
    <DefaultValue("")> _
    <Category("Braretix")> _
    Public Property ObjectQuery() As String Implements IObjectBindableControl.ObjectQuery
        Get
            Return Me.m_ObjectQuery
        End Get
        Set(ByVal value As String)
            Me.m_ObjectQuery = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether a child object is in error
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)> _
    Public ReadOnly Property IsInError() As Boolean Implements IObjectBindableControl.IsInError
        Get
            ' While ProgrammerVisible is False, the form reports no error and its children are not
            ' checked.
            If Not ProgrammerVisible Then Return False

            Return ObjectBindingHelper.IsChildInError(Me)
        End Get
    End Property

    ''' <summary>
    ''' Indicates the error provider that is used to display the error in the controls.
    ''' </summary>
    ''' <remarks>
    ''' In case where many child object container are in nested UserControl, the ErrorProvider
    ''' is not propagated to the nested user control. This situation can be used in case of nested
    ''' UserControl that are programmatically loaded in the parent object container.
    ''' </remarks>
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    <Browsable(False)> _
    Public Property ErrorProvider() As System.Windows.Forms.ErrorProvider Implements IObjectBindableControl.ErrorProvider
        Get
            Return Me.m_ErrorProvider
        End Get
        Set(ByVal Value As System.Windows.Forms.ErrorProvider)
            Me.m_ErrorProvider = Value

            ' Propagate the error provider to the sub-child contained into the user control.
            ' This is required in case off a child user control that is programatically loaded 
            ' and set on the current user control
            ObjectBindingHelper.DistributeErrorProviderToChildren(Me, m_ErrorProvider)
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the control should be visible or not.
    ''' </summary> 
    <Category("Braretix")> _
    <DefaultValue(True)> _
    <Description("Set the visibility of the control and turn on or off the error management on the control.")> _
    Public Property ProgrammerVisible() As Boolean Implements IObjectBindableControl.ProgrammerVisible
        Get
            Return Me.m_ProgrammerVisible
        End Get
        Set(ByVal value As Boolean)
            Me.m_ProgrammerVisible = value
            ' Setting the property always changes Visible as well. Use SetProgrammerVisible to
            ' change only the flag.
            Me.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so error checking is on until it is switched off.
    ''' </summary>
    Private m_ProgrammerVisible As Boolean = True

    ''' <summary>
    ''' Loads the control and handle the default object for the control.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        'create a new error provider if one does not exist
        'this prevent to get an error in the designer if binding at design time is used 
        'and there is no error provider set.
        If Me.ErrorProvider Is Nothing Then Me.ErrorProvider = New System.Windows.Forms.ErrorProvider
        ' The provider is assigned before MyBase.OnLoad. Its setter has already pushed it to the
        ' children by the time the Load handlers run.
        MyBase.OnLoad(e)

        ' Check whether the object is set. Otherwise, use the default object.
        ' Command for binding the default object to this control
        If Me.m_ObjectToBind Is Nothing AndAlso Not String.IsNullOrEmpty(Me.ObjectQuery) Then
            ' Assigns through the property rather than the field, so the query is applied and the
            ' result is distributed to the children.
            Me.ObjectToBind = Me
            ' OnObjectBindingDone is called only from this default-binding path.
            Me.OnObjectBindingDone()
        End If
    End Sub

    Public Sub Save() Implements IObjectBindableControl.Save
        ObjectBindingHelper.Save(Me)
    End Sub

    Public Sub Cancel() Implements IObjectBindableControl.Cancel
        ObjectBindingHelper.Cancel(Me)
    End Sub

    ''' <summary>
    ''' Overridable, unlike Save and Cancel, so derived forms can extend the refresh.
    ''' </summary>
    Public Overridable Sub RefreshValue() Implements IObjectBindableControl.RefreshValue
        ' Update the object values
        ObjectBindingHelper.RefreshValue(Me)
    End Sub

    ''' <summary>
    ''' This method is called after that default binding process is done and if everything seems done properly.
    ''' This method could be used by some user control to to some specific initialization of values, databinding
    ''' or else. We dont want to do it in the onload, because when used in the designer, onload is also called 
    ''' and can generate wrong behavior. Moreover, inheritance is not a good work since the real onload should
    ''' be override in the user control, and inside the overriden onload, the ProcessDefault ObjectCommand is 
    ''' done, then, everythig the the user put before that code will not work.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub OnObjectBindingDone()

    End Sub

    Public Sub SetProgrammerVisible(ByVal visible As Boolean, ByVal modifyControlVisibility As Boolean) Implements IObjectBindableControl.SetProgrammerVisible
        ' Writes the field directly so the property setter does not also force Visible.
        m_ProgrammerVisible = visible

        If modifyControlVisibility Then
            Me.Visible = visible
        End If
    End Sub

End Class
