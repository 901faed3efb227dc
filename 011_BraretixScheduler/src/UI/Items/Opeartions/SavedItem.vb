' Records an item taken by a copy or cut: the owner it came from, a clone, the original, and the
' model type and index it belonged to. SavedItem stores these as Object. GenericSavedItem shadows
' Owner, ClonedItem and OriginalItem with typed accessors that read and write the same base
' fields. A caller holding a SavedItem reference gets the Object versions, and a GenericSavedItem
' reference gets the typed ones.
Namespace UI.Items.Opeartions


    Public MustInherit Class SavedItem
        Private m_ClonedItem As Object
        Private m_Owner As Object
        Private m_OriginalItem As Object
        Private m_IsCut As Boolean = False ' Is in cut operation
        Private m_ModelDataType As Enums.ControlType
        Private m_ModelDataIndex As Integer
        Property ClonedItem As Object
            Get
                Return m_ClonedItem
            End Get
            Protected Set(ByVal value As Object)
                m_ClonedItem = value
            End Set
        End Property
        Overloads Property Owner As Object
            Get
                Return Me.m_Owner
            End Get
            Protected Set(ByVal value As Object)
                Me.m_Owner = value
            End Set
        End Property

        Overloads Property OriginalItem As Object
            Get
                Return Me.m_OriginalItem
            End Get
            Protected Set(ByVal value As Object)
                Me.m_OriginalItem = value
            End Set
        End Property

        Property IsCut As Boolean
            Get
                Return Me.m_IsCut
            End Get
            Protected Set(value As Boolean)

                Me.m_IsCut = value
            End Set
        End Property
        Property ModelDataIndex As Integer
            Get
                Return Me.m_ModelDataIndex
            End Get
            Protected Set(value As Integer)

                Me.m_ModelDataIndex = value
            End Set
        End Property
        Property ModelDataType As Enums.ControlType
            Get
                Return Me.m_ModelDataType
            End Get
            Set(value As Enums.ControlType)
                Me.m_ModelDataType = value
            End Set
        End Property

        Public Sub New(owner As Object, item As Object, originalItem As Object, modeldatatype As Enums.ControlType, modeldataindex As Integer, isCut As Boolean)
            Me.Owner = owner
            Me.ClonedItem = item
            Me.OriginalItem = originalItem

            Me.IsCut = isCut
            Me.ModelDataIndex = modeldataindex
            Me.ModelDataType = modeldatatype
        End Sub

    End Class

    ''' <summary>
    ''' MANAGER and ITEM have no constraints. The getters use CType, so a value stored through the
    ''' base class that is not of these types throws when read here.
    ''' </summary>
    Public Class GenericSavedItem(Of MANAGER, ITEM)
        Inherits SavedItem

        Shadows Property ClonedItem As ITEM
            Get
                Return CType(MyBase.ClonedItem, ITEM)
            End Get
            Protected Set(ByVal value As ITEM)
                MyBase.ClonedItem = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the base property, whose setter is protected, OriginalItem can be set publicly
        ''' through this typed accessor.
        ''' </summary>
        Shadows Property OriginalItem As ITEM
            Get
                Return CType(MyBase.OriginalItem, ITEM)
            End Get
            Set(ByVal value As ITEM)
                MyBase.OriginalItem = value
            End Set

        End Property

        Shadows Property Owner As MANAGER
            Get
                Return CType(MyBase.Owner, MANAGER)
            End Get
            Protected Set(ByVal value As MANAGER)
                MyBase.Owner = value
            End Set
        End Property

        ''' <summary>
        ''' Arguments pass straight to the base constructor, so the typed and Object views start out
        ''' holding the same objects.
        ''' </summary>
        Public Sub New(owner As MANAGER, item As ITEM, originalItem As ITEM, modeldatatype As Enums.ControlType, modeldataindex As Integer, isCut As Boolean)
            MyBase.New(owner, item, originalItem, modeldatatype, modeldataindex, isCut)
        End Sub

    End Class
End Namespace
