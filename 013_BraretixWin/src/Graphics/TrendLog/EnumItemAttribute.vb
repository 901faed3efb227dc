' Extends DisplayNameAttribute with three per-item flags for an enum field: whether it shows as a
' check box, whether it starts a group, and which Windows Forms Shortcut it binds. Every shorter
' overload fills the missing flags and chains to the five-argument constructor. That constructor
' hands item and display text to the base class, so Name, NumericValue and DisplayName come from
' there.
Namespace Graphics.TrendLog

    <AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Field)> _
    Public Class EnumItemAttribute
        Inherits DisplayNameAttribute

#Region "Fields"

        Private m_CheckBox As Boolean = False
        Private m_FirstGroupItem As Boolean = False
        Private m_Shortcutkey As Windows.Forms.Shortcut

#End Region

#Region "Properties"

        ''' <summary>
        ''' These properties are read-only, so attribute syntax cannot set them as named arguments;
        ''' callers must pick the constructor overload that carries the wanted flags.
        ''' </summary>
        ReadOnly Property Shortcutkey() As Windows.Forms.Shortcut
            Get
                Return m_Shortcutkey
            End Get
        End Property

        ReadOnly Property CheckBox() As Boolean
            Get
                Return m_CheckBox
            End Get
        End Property

        ReadOnly Property FirstGroupItem() As Boolean
            Get
                Return m_FirstGroupItem
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Each shorter overload passes to the full constructor, defaulting to no check box, not
        ''' first in group, and Shortcut.None.
        ''' </summary>
        Public Sub New(ByVal item As Object, ByVal displayname As String)
            Me.New(item, displayname, False, False, Shortcut.None)
        End Sub

        Public Sub New(ByVal item As Object, ByVal displayname As String, ByVal checkBox As Boolean)
            Me.New(item, displayname, checkBox, False, Shortcut.None)
        End Sub

        Public Sub New(ByVal item As Object, ByVal displayname As String, ByVal checkBox As Boolean, ByVal firstitem As Boolean)
            Me.New(item, displayname, checkBox, firstitem, Shortcut.None)
        End Sub

        ''' <summary>
        ''' Shortcut overloads leave FirstGroupItem False; only the full constructor sets it
        ''' together with a key.
        ''' </summary>
        Public Sub New(ByVal item As Object, ByVal displayname As String, ByVal key As Shortcut)
            Me.New(item, displayname, False, False, key)
        End Sub

        Public Sub New(ByVal item As Object, ByVal displayname As String, ByVal checkBox As Boolean, ByVal key As Shortcut)
            Me.New(item, displayname, checkBox, False, key)
        End Sub

        Public Sub New(ByVal item As Object, ByVal displayname As String, ByVal checkBox As Boolean, ByVal firstitem As Boolean, ByVal key As Shortcut)
            ' The item goes to DisplayNameAttribute, so it must convert with CInt.
            MyBase.New(item, displayname)
            ' The base constructor runs first, so an item that fails CInt throws before any of
            ' these flags are stored.
            m_CheckBox = checkBox
            m_FirstGroupItem = firstitem
            m_Shortcutkey = key
        End Sub

#End Region

    End Class

End Namespace
