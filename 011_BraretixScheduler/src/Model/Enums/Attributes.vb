' Declares attribute classes that attach names, numbers and flags to enum types and their fields,
' plus one attribute for classes that carries three Type values. DisplayNameAttribute is the root
' and holds the name, display name and numeric value. DefaultValueAttribute, SystemTypeAttribute
' and FormattableAttribute each add one value on top of it. EditingMenuAttribute derives straight
' from the root and adds menu data. Shorter constructor overloads forward through Me.New to the
' fullest overload, which calls MyBase.New before storing its own field, so the base values are
' always set first.
Namespace Model.Enums

    ''' <summary>
    ''' The chain runs FormattableAttribute, SystemTypeAttribute, DefaultValueAttribute,
    ''' DisplayNameAttribute. Each class adds one value and passes the rest to its base.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Field)>
    Public Class FormattableAttribute
        Inherits SystemTypeAttribute

        Public Sub New(name As String, numericvalue As Integer, displayname As String, fullname As String, formattable As Boolean)
            ' The default flag is False when it is not given.
            Me.New(name, numericvalue, displayname, fullname, False, formattable)
        End Sub

        ''' <summary>
        ''' MyBase.New runs the base field initializer that sets m_IsNotFormattable to False, and
        ''' the assignment below then overwrites it, so the derived value wins.
        ''' </summary>
        Public Sub New(name As String, numericvalue As Integer, displayname As String, fullname As String, defaultvalue As Boolean, formattable As Boolean)
            MyBase.New(name, numericvalue, displayname, fullname, defaultvalue)
            ' Stored inverted: formattable True gives IsNotFormattable False. Every attribute not
            ' built through this class has that same False value.
            m_IsNotFormattable = Not formattable
        End Sub
    End Class

    ''' <summary>
    ''' Stands apart from the enum attribute chain: it may be applied only to classes, and it holds
    ''' Type objects rather than names or numbers. None of the arguments is checked, so a Nothing
    ''' passed in is returned as Nothing by its property.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class TypeAttribute
        Inherits Attribute

        Private m_BacnetType As Type
        Private m_LonType As Type
        ''' <summary>
        ''' The explicit Nothing matches the value this field keeps when the constructor receives no
        ''' extra types.
        ''' </summary>
        Private m_BacnetIPType As Type = Nothing

        Public ReadOnly Property BacnetType As Type
            Get
                Return m_BacnetType
            End Get
        End Property

        Public ReadOnly Property LonType As Type
            Get
                Return m_LonType
            End Get
        End Property

        Public ReadOnly Property BacnetIPType As Type
            Get
                Return m_BacnetIPType
            End Get
        End Property

        ''' <summary>
        ''' Only the first extra type is kept, as BacnetIPType, and any further ones are ignored.
        ''' BacnetIPType stays Nothing when no extra type is given.
        ''' </summary>
        Public Sub New(bacnetType As Type, lonType As Type, ParamArray others As Type())
            m_BacnetType = bacnetType
            m_LonType = lonType
            ' Calling with only two types gives an empty array rather than Nothing, so checking
            ' Length is enough before reading others(0). For example, New(A, B, C) stores C as
            ' BacnetIPType.
            If others.Length > 0 Then
                m_BacnetIPType = others(0)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Skips DefaultValueAttribute and SystemTypeAttribute, so a menu entry has no Default flag and
    ''' no TypeFullName. Like every class built without FormattableAttribute, it reports
    ''' IsNotFormattable as False.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Field)>
    Public Class EditingMenuAttribute
        Inherits DisplayNameAttribute

        Private m_ParentKey As String
        Private m_TypeName As String
        Private m_StateSetKey As String
        Private m_IsFirstInGroup As Boolean
        ''' <summary>
        ''' The empty-string initializers are always replaced, because both constructors assign
        ''' iconKey and bitmapKey, so a Nothing argument leaves Nothing here.
        ''' </summary>
        Private m_Icon As String = ""
        Private m_Bitmap As String = ""
        Private m_ButtonIndex As Braretix.Scheduler.UI.Enums.ToolbarButtons

        Public ReadOnly Property ParentKey As String
            Get
                Return m_ParentKey
            End Get
        End Property

        Public ReadOnly Property TypeName As String
            Get
                Return m_TypeName
            End Get
        End Property

        Public ReadOnly Property StateSetKey As String
            Get
                Return m_StateSetKey
            End Get
        End Property

        Public ReadOnly Property IsFirstInGroup As Boolean
            Get
                Return m_IsFirstInGroup
            End Get
        End Property

        Public ReadOnly Property Icon As String
            Get
                Return m_Icon
            End Get
        End Property

        Public ReadOnly Property Bitmap As String
            Get
                Return m_Bitmap
            End Get
        End Property

        ''' <summary>
        ''' Stores every argument as given, with no checks. The iconKey argument goes to Icon and
        ''' bitmapKey goes to Bitmap, in that order below.
        ''' </summary>
        Public Sub New(name As String, displayname As String, parentKey As String, typename As String, stateSetKey As String, isFirstInGroup As Boolean, iconKey As String, bitmapKey As String, buttons As Braretix.Scheduler.UI.Enums.ToolbarButtons)
            ' Menu entries carry no numeric value, so NumericValue is always -1 for them.
            MyBase.New(name, -1, displayname)
            m_ParentKey = parentKey
            m_TypeName = typename
            m_StateSetKey = stateSetKey
            m_IsFirstInGroup = isFirstInGroup
            m_Bitmap = bitmapKey
            m_Icon = iconKey
            m_ButtonIndex = buttons
        End Sub

        Public Sub New(name As String, displayname As String, parentKey As String, typename As String, isFirstInGroup As Boolean, iconKey As String, bitmapKey As String, buttons As Braretix.Scheduler.UI.Enums.ToolbarButtons)
            ' This overload sets StateSetKey to an empty string, not Nothing.
            Me.New(name, displayname, parentKey, typename, "", isFirstInGroup, iconKey, bitmapKey, buttons)
        End Sub
    End Class

    ''' <summary>
    ''' The full name is kept only as a string and is never resolved to a Type here.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Field)>
    Public Class SystemTypeAttribute
        Inherits DefaultValueAttribute

        Private m_TypeFullName As String

        Public ReadOnly Property TypeFullName As String
            Get
                Return m_TypeFullName
            End Get
        End Property

        Public Sub New(name As String, numericvalue As Integer, displayname As String, fullname As String)
            ' The default flag is False when it is not given.
            Me.New(name, numericvalue, displayname, fullname, False)
        End Sub

        Public Sub New(name As String, numericvalue As Integer, displayname As String, fullname As String, defaultvalue As Boolean)
            MyBase.New(name, numericvalue, displayname, defaultvalue)
            m_TypeFullName = fullname
        End Sub
    End Class

    ''' <summary>
    ''' Default is set once by the constructor and has no setter, so it is fixed for the life of the
    ''' attribute.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Field)>
    Public Class DefaultValueAttribute
        Inherits DisplayNameAttribute

        Private m_Default As Boolean

        ''' <summary>
        ''' The brackets are needed because Default is a Visual Basic keyword.
        ''' </summary>
        Public ReadOnly Property [Default] As Boolean
            Get
                Return m_Default
            End Get
        End Property

        Public Sub New(name As String, numericvalue As Integer, displayname As String, defaultValue As Boolean)
            MyBase.New(name, numericvalue, displayname)
            m_Default = defaultValue
        End Sub
    End Class

    ''' <summary>
    ''' DisplayName and IsNotFormattable are read-only, so only NumericValue can be changed after
    ''' construction.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Field)>
    Public Class DisplayNameAttribute
        Inherits Attribute

        Private m_DisplayName As String
        Private m_Name As String
        Private m_NumericValue As Integer
        ''' <summary>
        ''' Stays False unless FormattableAttribute sets it; that is the only shown class that
        ''' writes it.
        ''' </summary>
        Protected m_IsNotFormattable As Boolean = False

        Public ReadOnly Property IsNotFormattable As Boolean
            Get
                Return m_IsNotFormattable
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return m_DisplayName
            End Get
        End Property

        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
            End Set
        End Property

        ''' <summary>
        ''' This is the only member with a working setter, so a value fixed in a constructor, such
        ''' as the -1 that EditingMenuAttribute passes, can later be replaced through it.
        ''' </summary>
        Public Property NumericValue As Integer
            Get
                Return m_NumericValue
            End Get
            Set(value As Integer)
                m_NumericValue = value
            End Set
        End Property

        ''' <summary>
        ''' Every derived constructor passes name, numericvalue and displayname in this order, so
        ''' swapping parameters here would change all of them.
        ''' </summary>
        Public Sub New(name As String, numericvalue As Integer, displayname As String)
            m_Name = name
            m_DisplayName = displayname
            m_NumericValue = numericvalue
        End Sub
    End Class

End Namespace
