Option Strict On
Option Explicit On

Namespace Configuration
    ''' <summary>
    ''' Stores a group of <see cref="IControllerSpecificDataStoreEntry"/>.
    ''' </summary>
    ''' <typeparam name="T">The type of controller specific property data store entry.</typeparam>
    Public Class ControllerSpecificDataStoreGroup(Of T As IControllerSpecificDataStoreEntry)
        Implements IControllerSpecificDataStoreGroup

#Region "properties"

        Private m_Name As String
        Private m_Entries As ControllerSpecificDataStoreEntryCollection(Of T)

        ''' <summary>
        ''' Gets the type of store entry.
        ''' </summary>
        Public ReadOnly Property EntryType() As Type Implements IControllerSpecificDataStoreGroup.EntryType
            Get
                ' Reports the type argument, so it is known even while the group has no entries.
                Return GetType(T)
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the group.
        ''' </summary>
        Public ReadOnly Property Name() As String Implements IControllerSpecificDataStoreGroup.Name
            Get
                Return m_Name
            End Get
        End Property

        ''' <summary>
        ''' Gets the collection of stored entries.
        ''' </summary>
        Public ReadOnly Property Entries() As ControllerSpecificDataStoreEntryCollection(Of T)
            Get
                Return m_Entries
            End Get
        End Property
        ''' <summary>
        ''' Exposes the same live list as Entries, so additions through Entries are seen by
        ''' interface callers.
        ''' </summary>
        Private ReadOnly Property IControllerSpecificDataStoreGroup_Entries() As System.Collections.Generic.IEnumerable(Of IControllerSpecificDataStoreEntry) Implements IControllerSpecificDataStoreGroup.Entries
            Get
                Return Entries
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Create a new controller specific property data store group instance.
        ''' </summary>
        Public Sub New(name As String)
            ' The name is not validated. Entries start empty and the collection instance never
            ' changes.
            MyBase.new()
            m_Name = name
            m_Entries = New ControllerSpecificDataStoreEntryCollection(Of T)()
        End Sub

    End Class
End Namespace
