Imports Braretix.Network.Data.Interface

Namespace ObjectTree
    ''' <summary>
    ''' Inherits Cancel from CancelEventArgs, so a handler can set it to ask that the action not be
    ''' invoked on the object.
    ''' </summary>
    Public Class ActionInvokingEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private m_Action As DisplayableObjectAction
        Private m_Object As IDisplayableObject

        ''' <summary>
        ''' Returns the action to invoke.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Action() As DisplayableObjectAction
            Get
                Return m_Action
            End Get
        End Property

        ''' <summary>
        ''' Returns the object for which to invoke the action.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property [Object]() As IDisplayableObject
            Get
                Return m_Object
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the <see cref="ActionInvokingEventArgs" /> class.
        ''' </summary>
        ''' <param name="action">The action to invoke.</param>
        ''' <param name="obj">The object on which to invoke the action.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal action As DisplayableObjectAction, ByVal obj As IDisplayableObject)
            ' Both values are fixed here. The read-only properties give handlers no way to swap
            ' the action or the target object.
            Me.m_Action = action
            Me.m_Object = obj
        End Sub
    End Class
End Namespace
