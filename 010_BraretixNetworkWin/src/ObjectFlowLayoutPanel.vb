' A FlowLayoutPanel that acts as a binding container. An object assigned to ObjectToBind, narrowed
' by ObjectQuery when one is set, is handed to the bindable controls beneath it, and an assigned
' ErrorProvider follows the same path. Error checks, Save, Cancel and RefreshValue are forwarded
' to ObjectBindingHelper, which walks this panel's children, so nested containers repeat the
' process level by level. ProgrammerVisible decides whether the panel counts in error checks and
' whether its parent's Save and Cancel reach it.
Imports System.ComponentModel
Imports Braretix.Shared.Tools


Public Class ObjectFlowLayoutPanel
    Inherits FlowLayoutPanel
    Implements IObjectBindableControl

    ''' <summary>
    ''' Holds the object after the query has been applied, not the one the parent passed in.
    ''' </summary>
    Private m_ObjectToBind As Object
    ''' <summary>
    ''' True by default, so a new panel accepts whatever object its parent distributes.
    ''' </summary>
    Private m_InheritObject As Boolean = True
    Private m_ObjectQuery As String = String.Empty
    Private m_ErrorProvider As ErrorProvider
    Private m_ProgrammerVisible As Boolean = True

    <Category("Braretix"), Description("Indicates whether the control will inherit the bindable object from its parent."), DefaultValue(True)> _
    Public Property InheritObject() As Boolean Implements IObjectBindableControl.InheritObject
        Get
            Return m_InheritObject
        End Get
        Set(ByVal value As Boolean)
            m_InheritObject = value
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ObjectToBind() As Object Implements IObjectBindableControl.ObjectToBind
        Get
            Return m_ObjectToBind
        End Get
        Set(value As Object)
            ' The query runs once, at assignment, against the incoming object. Changing
            ' ObjectQuery later does not query again, so set it before the object arrives.
            If Not String.IsNullOrEmpty(m_ObjectQuery) Then
                m_ObjectToBind = ObjectTools.GetObjectFromQuery(value, m_ObjectQuery)
            Else
                m_ObjectToBind = value
            End If
            ' Children are updated at once. A bindable control added afterwards gets no object
            ' until the next assignment, because OnControlAdded passes on only the ErrorProvider.
            ObjectBindingHelper.DistributeObjectToChildren(Me, m_ObjectToBind)
        End Set
    End Property

    <Category("Braretix"), Description("Indicates the object query to perform from a parent object to obtain the object to load. The parent object must be an object like an ObjectPanel that distributes an object to its children." + _
                                       "An empty query will keep the object from the parent."), DefaultValue("")> _
    Public Property ObjectQuery() As String Implements IObjectBindableControl.ObjectQuery
        Get
            Return m_ObjectQuery
        End Get
        Set(ByVal value As String)
            m_ObjectQuery = value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property IsInError() As Boolean Implements IObjectBindableControl.IsInError
        Get
            ' A hidden panel reports no error, whatever its children hold.
            If Not ProgrammerVisible Then Return False
            Return ObjectBindingHelper.IsChildInError(Me)
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ErrorProvider() As ErrorProvider Implements IObjectBindableControl.ErrorProvider
        Get
            Return m_ErrorProvider
        End Get
        Set(ByVal value As ErrorProvider)
            m_ErrorProvider = value
            ObjectBindingHelper.DistributeErrorProviderToChildren(Me, m_ErrorProvider)
        End Set
    End Property

    <Category("Braretix"), Description("Set the visibility of the control and turn on or off the error management on the control."), DefaultValue(True)> _
    Public Property ProgrammerVisible() As Boolean Implements IObjectBindableControl.ProgrammerVisible
        Get
            Return m_ProgrammerVisible
        End Get
        Set(ByVal value As Boolean)
            m_ProgrammerVisible = value
            ' This setter changes both the flag and Visible; SetProgrammerVisible can change the
            ' flag alone.
            Visible = value
        End Set
    End Property

    Public Sub Save() Implements IObjectBindableControl.Save
        ObjectBindingHelper.Save(Me)
    End Sub

    Public Sub Cancel() Implements IObjectBindableControl.Cancel
        ObjectBindingHelper.Cancel(Me)
    End Sub

    Public Sub RefreshValue() Implements IObjectBindableControl.RefreshValue
        ObjectBindingHelper.RefreshValue(Me)
    End Sub

    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        MyBase.OnControlAdded(e)
        If TypeOf e.Control Is IObjectBindableControl Then
            ' Nothing is pushed when no provider is set, so a child added first keeps its own.
            If m_ErrorProvider IsNot Nothing Then CType(e.Control, IObjectBindableControl).ErrorProvider = Me.m_ErrorProvider
        End If
    End Sub

    Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
        MyBase.OnControlRemoved(e)
        If TypeOf e.Control Is IObjectBindableControl Then
            ' If the removed child is one of these containers, its setter then clears the provider
            ' from its own descendants too.
            CType(e.Control, IObjectBindableControl).ErrorProvider = Nothing
        End If
    End Sub

    ''' <summary>
    ''' With modifyControlVisibility False only the flag changes, which is how the helper copies
    ''' Visible into the flag.
    ''' </summary>
    Public Sub SetProgrammerVisible(ByVal visible As Boolean, modifyControlVisibility As Boolean) Implements IObjectBindableControl.SetProgrammerVisible
        m_ProgrammerVisible = visible
        If modifyControlVisibility Then
            Me.Visible = visible
        End If
    End Sub
End Class
