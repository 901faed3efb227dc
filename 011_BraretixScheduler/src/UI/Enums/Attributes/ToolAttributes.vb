' Attribute classes that describe UI commands and tools: ActionAttribute binds a tool id, a type
' and a string key, plus an optional before-popup key, to a method or property, while
' ToolAttribute and its subclass EditorTypeAttribute describe an enum field as a tool. A
' ToolAttribute stores its display text, numeric value, parent tool ids, icon resource key,
' toolbar buttons, shortcut and flags. Each of its constructor overloads funnels into the
' thirteen-argument constructor, which fills the parent list and the per-parent first-in-group map
' in a single pass. Key() and ToString() read that stored state, so they depend on what the
' constructors filled in.
Namespace UI.Enums.Attributes
    ''' <summary>
    ''' Defines the attribute to set for a command inside a BaseUI class
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method Or _
             AttributeTargets.Property, AllowMultiple:=False)> _
    Public Class ActionAttribute
        Inherits Attribute

        Private m_ID As ToolIds
        Private m_TypeValue As Type
        Private m_Key As String
        Private m_BeforePopupMethodName As String
        Private m_ToolObject As Object

        Public ReadOnly Property TypeValue() As Type
            Get
                Return m_TypeValue
            End Get
        End Property

        Public Property ID() As ToolIds
            Get
                Return m_ID
            End Get
            Set(ByVal value As ToolIds)
                m_ID = value
            End Set
        End Property

        Public Property Key() As String
            Get
                Return m_Key
            End Get
            Set(ByVal value As String)
                m_Key = value
            End Set
        End Property

        Public Property BeforePopupCommandKey As String
            Get
                Return m_BeforePopupMethodName
            End Get
            Set(ByVal value As String)
                m_BeforePopupMethodName = value
            End Set
        End Property

        Public Property ToolObject As Object
            Get
                Return m_ToolObject
            End Get
            Set(ByVal value As Object)
                m_ToolObject = value
            End Set
        End Property

        ''' <summary>
        ''' The key is stored as its ToString() text, so an enum member becomes its name; a Nothing
        ''' key throws here.
        ''' </summary>
        Public Sub New(ByVal id As ToolIds, ByVal typevalue As Type, ByVal key As Object, ByVal beforepopupmethodname As String)
            m_ID = id
            m_TypeValue = typevalue
            Me.Key = key.ToString
            Me.BeforePopupCommandKey = beforepopupmethodname
        End Sub

        ''' <summary>
        ''' Uses an empty string as the before-popup key when none is given.
        ''' </summary>
        Public Sub New(ByVal id As ToolIds, ByVal typevalue As Type, ByVal key As Object)
            Me.New(id, typevalue, key, "")
        End Sub

        ''' <summary>
        ''' Prints the id name and the full type name, for example "SomeId (type:
        ''' Namespace.SomeType)".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0} (type: {1})", ID.ToString, TypeValue.ToString)
        End Function
    End Class

    ''' <summary>
    ''' A ToolAttribute that also carries an editor type and always has exactly one parent.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or _
        AttributeTargets.Enum, AllowMultiple:=False)> _
    Public Class EditorTypeAttribute
        Inherits ToolAttribute
        Private m_EditorTypeValue As Type

        Public ReadOnly Property EditorTypeValue() As Type
            Get
                Return Me.m_EditorTypeValue
            End Get
        End Property

        Public Sub New(ByVal value As Object, ByVal displayname As String, ByVal parentIds As ToolIds, ByVal typevalue As Type, ByVal editortypevalue As Type, ByVal stateSetKey As String)
            ' Passes value as the item and also as the numeric value, with ItemId set to None and
            ' a single parent not marked first in group. It sets no icon, toolbar buttons or
            ' shortcut, and marks the item as neither special nor text-changeable.
            MyBase.New(value, displayname, Convert.ToDouble(value), ToolIds.None, New ToolIds() {parentIds}, typevalue, stateSetKey, New Boolean() {False}, Nothing, ToolbarButtons.None, Windows.Forms.Shortcut.None, False)
            Me.m_EditorTypeValue = editortypevalue
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0} (Parent: {1})", DisplayName, ParentIds(0).ToString)
        End Function

    End Class

    ''' <summary>
    ''' Describes one tool item on an enum field; a tool may hang under several parents, each with
    ''' its own first-in-group flag.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field Or _
              AttributeTargets.Enum, AllowMultiple:=False)> _
    Public Class ToolAttribute
        Inherits Attribute

        Protected m_DisplayName As String
        Protected m_Item As System.Enum
        Protected m_NumericValue As Integer
        Private m_ItemId As ToolIds
        ''' <summary>
        ''' Built empty here so that the constructor loop can append to it.
        ''' </summary>
        Private m_ParentIds As List(Of ToolIds) = New List(Of ToolIds)()
        Private m_TypeValue As System.Type
        Private m_Icon As String 'The resource key of the icon
        Private m_StateSetKey As String
        ''' <summary>
        ''' Maps each parent id to whether this item starts a group under that parent; the main
        ''' constructor keeps its keys in step with m_ParentIds.
        ''' </summary>
        Private m_IsFirstInGroup As Dictionary(Of ToolIds, Boolean) = New Dictionary(Of ToolIds, Boolean)
        Private m_ButtonInfo As ToolbarButtons
        Private m_Shortcut As Windows.Forms.Shortcut
        Private m_IsSpecial As Boolean = False
        Private m_IsTextChangeable As Boolean = False

        Public ReadOnly Property IsTextChangeable As Boolean
            Get
                Return Me.m_IsTextChangeable
            End Get
        End Property
        Public ReadOnly Property IsSpecial As Boolean
            Get
                Return Me.m_IsSpecial
            End Get
        End Property

        Public ReadOnly Property ButtonInfo As ToolbarButtons
            Get
                Return Me.m_ButtonInfo
            End Get
        End Property
        Public ReadOnly Property Shortcut As Windows.Forms.Shortcut
            Get
                Return Me.m_Shortcut
            End Get
        End Property

        Public Overridable ReadOnly Property DisplayName() As String
            Get
                Return Me.m_DisplayName
            End Get
        End Property

        Public ReadOnly Property Item As System.Enum
            Get
                Return m_Item
            End Get
        End Property

        Public Overridable ReadOnly Property NumericValue() As Integer
            Get
                Return Me.m_NumericValue
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored list itself, so callers that change it change this attribute.
        ''' </summary>
        Public ReadOnly Property ParentIds() As List(Of ToolIds)
            Get
                Return m_ParentIds
            End Get
        End Property

        Public ReadOnly Property TypeValue() As System.Type
            Get
                Return m_TypeValue
            End Get
        End Property

        Public ReadOnly Property StateSetKey() As String
            Get
                Return m_StateSetKey
            End Get
        End Property

        Public ReadOnly Property IsFirstInGroup() As Dictionary(Of ToolIds, Boolean)
            Get
                Return m_IsFirstInGroup
            End Get
        End Property

        Public ReadOnly Property Icon() As String
            Get
                Return Me.m_Icon
            End Get
        End Property

        Public Property ItemId() As ToolIds
            Get
                Return m_ItemId
            End Get
            Set(ByVal value As ToolIds)
                m_ItemId = value
            End Set
        End Property

        ''' <summary>
        ''' Every other constructor ends up here. The value is kept as Item only when it is an enum
        ''' member; otherwise Item stays Nothing.
        ''' </summary>
        Public Sub New(ByVal value As Object, ByVal displayname As String, ByVal numericvalue As Integer, ByVal itemId As ToolIds, ByVal parentIds As ToolIds(), ByVal typevalue As System.Type, ByVal stateSetKey As String, ByVal isFirstInGroup() As Boolean, ByVal image As String, ByVal buttons As ToolbarButtons, ByVal shortcut As Windows.Forms.Shortcut, ByVal specialItem As Boolean, ByVal textChangeable As Boolean)
            If TypeOf (value) Is System.Enum Then
                m_Item = value
            End If

            m_DisplayName = displayname
            m_NumericValue = numericvalue
            m_ItemId = itemId
            m_TypeValue = typevalue
            Me.m_StateSetKey = stateSetKey
            Me.m_Icon = image
            Me.m_ButtonInfo = buttons
            Me.m_Shortcut = shortcut
            Me.m_IsSpecial = specialItem
            Me.m_IsTextChangeable = textChangeable
            ' isFirstInGroup needs an entry at each index of parentIds. For example, parents {A,
            ' B} with flags {True, False} give ParentIds [A, B] and IsFirstInGroup {A: True, B:
            ' False}. A repeated parent id makes Dictionary.Add throw after the list has already
            ' taken the duplicate.
            For i As Integer = 0 To parentIds.Length - 1
                Me.ParentIds.Add(parentIds(i))
                Me.IsFirstInGroup.Add(parentIds(i), isFirstInGroup(i))
            Next

        End Sub

        Public Sub New(ByVal value As Object, ByVal displayname As String, ByVal numericvalue As Integer, ByVal itemId As ToolIds, ByVal parentIds As ToolIds(), ByVal typevalue As System.Type, ByVal stateSetKey As String, ByVal isFirstInGroup() As Boolean, ByVal resourceImageKey As String, ByVal buttons As ToolbarButtons, ByVal shortcut As Windows.Forms.Shortcut, ByVal specialItem As Boolean)
            Me.New(value, displayname, numericvalue, itemId, parentIds, typevalue, stateSetKey, isFirstInGroup, resourceImageKey, buttons, shortcut, specialItem, False)
        End Sub

        ''' <summary>
        ''' The Nothing default for isFirstInGroup works only with an empty parentIds array, because
        ''' the loop indexes into it once per parent.
        ''' </summary>
        Public Sub New(ByVal value As Object, ByVal displayname As String, ByVal numericvalue As Integer, ByVal itemId As ToolIds, ByVal parentIds As ToolIds(), ByVal typevalue As System.Type, Optional ByVal stateSetKey As String = "", Optional ByVal isFirstInGroup() As Boolean = Nothing, Optional ByVal resourceImageKey As String = "", Optional ByVal buttons As ToolbarButtons = ToolbarButtons.None, Optional ByVal shortcut As Windows.Forms.Shortcut = Windows.Forms.Shortcut.None)
            Me.New(value, displayname, numericvalue, itemId, parentIds, typevalue, stateSetKey, isFirstInGroup, resourceImageKey, buttons, shortcut, False, False)
        End Sub

        Public Sub New(ByVal value As Object, ByVal displayname As String, ByVal parentId As ToolIds, ByVal typevalue As Type)
            Me.New(value, displayname, parentId, typevalue, False)
        End Sub

        ''' <summary>
        ''' Takes the numeric value from the enum member's underlying integer through
        ''' Convert.ToInt32, sets ItemId to None and gives a single parent that is not first in
        ''' group.
        ''' </summary>
        Public Sub New(ByVal value As Object, ByVal displayname As String, ByVal parentId As ToolIds, ByVal typevalue As System.Type, ByVal isSpecial As Boolean)
            Me.New(value, displayname, Convert.ToInt32(value), ToolIds.None, New ToolIds() {parentId}, typevalue, "", New Boolean() {False}, "", ToolbarButtons.None, Windows.Forms.Shortcut.None, isSpecial, False)
        End Sub

        ''' <summary>
        ''' With no explicit ItemId the key is the name of the enum member in Item, so this path
        ''' needs a value that was an enum; otherwise the ItemId name is used.
        ''' </summary>
        Public Function Key() As String
            If Me.ItemId = ToolIds.None Then
                Return Me.Item.ToString()
            End If
            Return Me.ItemId.ToString()
        End Function
        ''' <summary>
        ''' Shows only the first parent, so at least one parent id must have been supplied.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0} (Parent: {1})", DisplayName, ParentIds(0).ToString)
        End Function
    End Class


End Namespace
