' A Panel that serves as a binding root or an intermediate binding container. The object set on
' ObjectToBind, or the part of it chosen by ObjectQuery, is stored and pushed down to the bindable
' controls inside. An ErrorProvider set on the panel travels the same way. Error checks, Save,
' Cancel and RefreshValue run through ObjectBindingHelper over the panel's children, and the
' panel's own flags decide whether its parent includes it.
Imports System.ComponentModel
Imports Braretix.Shared.Tools


Public Class ObjectPanel
    Inherits Panel
    Implements IObjectBindableControl

    ''' <summary>
    ''' The value after ObjectQuery has been applied; this is what children receive.
    ''' </summary>
    Private m_ObjectToBind As Object
    ''' <summary>
    ''' Starts True, so a nested panel accepts its parent's object by default.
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
            ' An empty query stores the incoming object as is. A non-empty one is evaluated only
            ' at this moment, so it must be set before the object is assigned.
            If Not String.IsNullOrEmpty(m_ObjectQuery) Then
                m_ObjectToBind = ObjectTools.GetObjectFromQuery(value, m_ObjectQuery)
            Else
                m_ObjectToBind = value
            End If
            ' Children are refreshed with the stored object straight away; controls added later
            ' get it only on the next assignment.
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
            ' Hiding the panel suppresses its error state entirely.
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
            ' Setting the property also toggles Visible, whereas SetProgrammerVisible can leave
            ' Visible alone.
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
            ' The provider is handed on only if this panel already has one, so an added child is
            ' never given Nothing here.
            If m_ErrorProvider IsNot Nothing Then CType(e.Control, IObjectBindableControl).ErrorProvider = Me.m_ErrorProvider
        End If
    End Sub

    Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)
        MyBase.OnControlRemoved(e)
        If TypeOf e.Control Is IObjectBindableControl Then
            ' Removal clears the child's provider; if the child is itself a container, the
            ' clearing reaches its descendants.
            CType(e.Control, IObjectBindableControl).ErrorProvider = Nothing
        End If
    End Sub

    ''' <summary>
    ''' False for modifyControlVisibility updates only the flag, which lets the helper copy Visible
    ''' into it.
    ''' </summary>
    Public Sub SetProgrammerVisible(ByVal visible As Boolean, modifyControlVisibility As Boolean) Implements IObjectBindableControl.SetProgrammerVisible
        m_ProgrammerVisible = visible
        If modifyControlVisibility Then
            Me.Visible = visible
        End If
    End Sub
End Class
