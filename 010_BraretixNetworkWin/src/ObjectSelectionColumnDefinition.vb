Imports System.Reflection

''' <summary>
''' A column of a <see cref="GenericSelectionForm"/>: its key, header text, width, sort order and
''' how each kind of listed object gives the value of its cell.
''' </summary>
Public Class ObjectSelectionColumnDefinition

    Private ReadOnly m_Key As String
    Private ReadOnly m_BindingInfos As New ObjectSelectionColumnBindingInfoCollection()

    Public Sub New(key As String)
        m_Key = key
        Me.Text = key
        Me.PreferedWidth = 100
    End Sub

    Public ReadOnly Property Key As String
        Get
            Return m_Key
        End Get
    End Property

    ''' <summary>
    ''' The column header.
    ''' </summary>
    Public Property Text As String

    ''' <summary>
    ''' The width of the column header, in pixels.
    ''' </summary>
    Public Property PreferedWidth As Integer

    ''' <summary>
    ''' Sorts the column; Nothing sorts by cell text.
    ''' </summary>
    Public Property SortComparer As IComparer

    Public ReadOnly Property BindingInfos As ObjectSelectionColumnBindingInfoCollection
        Get
            Return m_BindingInfos
        End Get
    End Property

End Class

Public Class ObjectSelectionColumnDefinitionCollection
    Inherits List(Of ObjectSelectionColumnDefinition)
End Class

''' <summary>
''' How the objects of one type give the value of a column's cells.
''' </summary>
Public MustInherit Class ObjectSelectionColumnBindingInfo

    Private ReadOnly m_ObjectType As Type

    Protected Sub New(objectType As Type)
        m_ObjectType = objectType
    End Sub

    ''' <summary>
    ''' The type of the objects (including derived types) the binding applies to.
    ''' </summary>
    Public ReadOnly Property ObjectType As Type
        Get
            Return m_ObjectType
        End Get
    End Property

    Public MustOverride Function GetObjectValue(obj As Object) As Object

End Class

''' <summary>
''' Takes the cell value from a property or field of the object.
''' </summary>
Public Class ObjectSelectionColumnMemberBindingInfo
    Inherits ObjectSelectionColumnBindingInfo

    Private ReadOnly m_MemberName As String

    Public Sub New(objectType As Type, memberName As String)
        MyBase.New(objectType)
        m_MemberName = memberName
    End Sub

    Public ReadOnly Property MemberName As String
        Get
            Return m_MemberName
        End Get
    End Property

    Public Overrides Function GetObjectValue(obj As Object) As Object
        Dim objectProperty As PropertyInfo = obj.GetType().GetProperty(m_MemberName, BindingFlags.Public Or BindingFlags.Instance)
        If objectProperty IsNot Nothing Then
            Return objectProperty.GetValue(obj, Nothing)
        End If

        Return obj.GetType().GetField(m_MemberName, BindingFlags.Public Or BindingFlags.Instance).GetValue(obj)
    End Function

End Class

''' <summary>
''' Takes the cell value from a callback given the object.
''' </summary>
Public Class ObjectSelectionColumnCallbackBindingInfo
    Inherits ObjectSelectionColumnBindingInfo

    Private ReadOnly m_Callback As Func(Of Object, Object)

    Public Sub New(objectType As Type, callback As Func(Of Object, Object))
        MyBase.New(objectType)
        m_Callback = callback
    End Sub

    Public Overrides Function GetObjectValue(obj As Object) As Object
        Return m_Callback.Invoke(obj)
    End Function

End Class

Public Class ObjectSelectionColumnBindingInfoCollection
    Inherits List(Of ObjectSelectionColumnBindingInfo)

    ''' <summary>
    ''' The first binding whose type the object is an instance of; Nothing when none applies.
    ''' </summary>
    Public Function GetObjectBindingInfo(obj As Object) As ObjectSelectionColumnBindingInfo
        Return Me.FirstOrDefault(Function(info) info.ObjectType.IsInstanceOfType(obj))
    End Function

End Class
