' A named entity whose name starts as "New Template", attached to a scene manager by friend code.
' The name is held in a replaceable property. Remove does nothing, and NameAlreadyExist reports no
' conflict for any name.
Imports Braretix.Shared.Properties


Namespace Configuration.Common

    Public Class SmartVueTemplate
        Implements ISmartVueEntity

        Private m_Name As GenericProperty(Of String)

        Public Sub New()
            m_Name = New GenericProperty(Of String)(Me, "Name", "New Template")
        End Sub

        ''' <summary>
        ''' Friend, so only code in the same assembly attaches the manager.
        ''' </summary>
        Friend Sub SetSceneManager(manager As SmartVueSceneManager)
            m_SceneManager = manager
        End Sub

        Private m_SceneManager As SmartVueSceneManager

        Public Property Name As GenericProperty(Of String) Implements ISmartVueEntity.Name
            Get
                Return m_Name
            End Get
            Set(value As GenericProperty(Of String))
                m_Name = value
            End Set
        End Property

        Public Sub Remove() Implements ISmartVueEntity.Remove
        End Sub

        Public Function NameAlreadyExist(name As String) As Boolean Implements ISmartVueEntity.NameAlreadyExist
            Return False
        End Function
    End Class
End Namespace
