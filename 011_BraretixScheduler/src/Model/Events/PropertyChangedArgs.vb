Option Strict On
Option Explicit On

Namespace Model.Events
''' <summary>
''' Arguments for a Property changed event.
''' </summary>
''' <remarks>
''' <para>Typically, it may be used by UI to provide information about property changes, without knowing the proper
''' model API.</para>
''' </remarks>
Public Class PropertyChangedArgs :  Inherits EventArgs
    ''' <summary>
    ''' All four values are set only in the constructor and exposed read-only, so a handler cannot
    ''' replace what the other handlers of the same event receive.
    ''' </summary>
    Private m_NewPropertyValue As Object
    Private m_OldPropertyValue As Object
    Private m_Owner As Object
    Private m_PropertyName As String

    ''' <summary>
    ''' Retrieve the new value of the changed property
    ''' </summary>
    Public ReadOnly Property NewPropertyValue As Object
        Get
            Return m_NewPropertyValue
        End Get
    End Property

    ''' <summary>
    ''' Retrieve the old value of the changed property
    ''' </summary>
    Public ReadOnly Property OldPropertyValue As Object
        Get
            Return m_OldPropertyValue
        End Get
    End Property

    ''' <summary>
    ''' Retrieve the owner of the changed property
    ''' </summary>
    Public ReadOnly Property Owner As Object
        Get
            Return m_Owner
        End Get
    End Property

    ''' <summary>
    ''' Retrieve the name of the changed property
    ''' </summary>
    Public ReadOnly Property PropertyName As String
        Get
            Return m_PropertyName
        End Get
    End Property

    ''' <summary>
    ''' This constructor initializes the arguments of a property changed event.
    ''' </summary>
    ''' <param name="owner">The parent of the changed property.</param>
    ''' <param name="newItem">The property new value.</param>
    ''' <param name="oldItem">The property old value.</param>
    ''' <param name="propertyName">The name of the changed property.</param>
    Public Sub New(owner As Object, newItem As Object, oldItem As Object, propertyName As String)
        ' The new value comes before the old one in the parameter list. Swapping them at a call
        ' site still compiles and silently reverses NewPropertyValue and OldPropertyValue.
        m_NewPropertyValue = newItem
        m_OldPropertyValue = oldItem
        m_Owner = owner
        m_PropertyName = propertyName
    End Sub
End Class
End Namespace
