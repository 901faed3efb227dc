Option Strict On
Option Explicit On

Namespace Configuration
    ''' <summary>
    ''' Store controller specific properties.
    ''' </summary>
    Public MustInherit Class ControllerSpecificDataStore
        Implements IControllerSpecificDataStore

#Region "properties"

        ''' <summary>
        ''' Set once in the constructor and never replaced.
        ''' </summary>
        Private m_Groups As ControllerSpecificDataStoreGroupCollection

        ''' <summary>
        ''' Get a value that indicates whether this property data is empty.
        ''' </summary>
        Public MustOverride ReadOnly Property IsEmpty() As Boolean Implements IControllerSpecificDataStore.IsEmpty

        ''' <summary>
        ''' Gets the groups of controller specific property data provided with the target platform.
        ''' </summary>
        Public ReadOnly Property Groups() As ControllerSpecificDataStoreGroupCollection Implements IControllerSpecificDataStore.Groups
            Get
                Return m_Groups
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Creates a new <see cref="ControllerSpecificDataStore"/> instance.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
            ' Groups start empty. IsEmpty is defined by derived classes and need not reflect
            ' Groups.Count.
            m_Groups = New ControllerSpecificDataStoreGroupCollection()
        End Sub

    End Class
End Namespace
