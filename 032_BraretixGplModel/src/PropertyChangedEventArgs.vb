' Extends the standard property-changed arguments with the changed object, its old and new values,
' and a link between related events. Building an event with a sourceEvent stores that source and
' makes the source point forward to the new event through SetSourceEvent. RootEvent then walks
' back to the first event in the chain, and NextEvent steps forward. ValueChanged compares the two
' values with Object.Equals.
Imports System.ComponentModel
''' <summary>
''' Arguments of a Property Changed Event 
''' </summary>
Public Class PropertyChangedEventArgs
    Inherits System.ComponentModel.PropertyChangedEventArgs

    Private m_ModifiedObject As Object
    ''' <summary>Subsequent event => Generates this event when handling an event internally/recursively (ie propertychanged...)</summary>
    Private m_SourceEvent As PropertyChangedEventArgs
    ''' <summary>
    ''' This is filled only by a later event's constructor. A second event built from the same
    ''' source replaces the earlier forward link.
    ''' </summary>
    Private m_NextEvent As PropertyChangedEventArgs
    Private m_OldValue As Object
    Private m_NewValue As Object

#Region " Properties "

    Public ReadOnly Property ModifiedObject() As Object
        Get
            Return m_ModifiedObject
        End Get
    End Property

    Public ReadOnly Property OldValue() As Object
        Get
            Return m_OldValue
        End Get
    End Property

    Public ReadOnly Property NewValue() As Object
        Get
            Return m_NewValue
        End Get
    End Property

    Public ReadOnly Property SourceEvent() As PropertyChangedEventArgs
        Get
            Return m_SourceEvent
        End Get
    End Property

    Public ReadOnly Property RootEvent() As PropertyChangedEventArgs
        Get
            If (m_SourceEvent Is Nothing) Then
                Return Me
            Else
                ' For example, with chain A, B, C where C came from B and B from A, C.RootEvent
                ' asks B, B asks A, and A has no source, so A is returned.
                Return m_SourceEvent.RootEvent
            End If
        End Get
    End Property

    Public ReadOnly Property NextEvent() As PropertyChangedEventArgs
        Get
            Return m_NextEvent
        End Get
    End Property

    Public Overridable ReadOnly Property ValueChanged() As Boolean
        Get
            ' Both values Nothing, as with the two-argument constructor, gives False.
            Return Not Object.Equals(m_OldValue, m_NewValue)
        End Get
    End Property

#End Region

#Region " Ctor "

    Public Sub New(ByVal modifiedObject As Object,
                      ByVal propertyName As String)
        Me.New(modifiedObject, propertyName, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal modifiedObject As Object,
                      ByVal propertyName As String,
                  ByVal oldValue As Object,
                  ByVal newValue As Object)
        Me.New(modifiedObject, propertyName, Nothing, oldValue, newValue)
    End Sub

    Public Sub New(ByVal modifiedObject As Object,
                   ByVal propertyName As String,
                   ByVal sourceEvent As PropertyChangedEventArgs,
                   ByVal oldValue As Object,
                   ByVal newValue As Object)
        MyBase.New(propertyName)
        m_ModifiedObject = modifiedObject
        m_SourceEvent = sourceEvent
        If (sourceEvent IsNot Nothing) Then
            ' This sets the source's NextEvent to the new event, so the chain can be followed both
            ' ways.
            sourceEvent.SetSourceEvent(Me)
        End If
        m_OldValue = oldValue
        m_NewValue = newValue
    End Sub

    ''' <summary> Internal Use onlly. Sets the next property changed event
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Sub SetSourceEvent(ByVal nextEvent As PropertyChangedEventArgs)
        m_NextEvent = nextEvent
    End Sub

#End Region

End Class
