' Represents a named condition kept in a SmartVueSceneManager's Conditions list. It can be loaded
' from the "name" attribute of an XML node and written back as a Condition element. The manager is
' attached through SetSceneManager, and Index, Remove and NameAlreadyExist all work through that
' manager's list.
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.Common
    Public Class SmartVueCondition
        Implements ISmartVueEntity

#Region "Private Members"
        ''' <summary>
        ''' Starts as "New Condition" unless the XML constructor overwrites it.
        ''' </summary>
        Private m_Name As New GenericProperty(Of String)(Me, "Name", "New Condition")
        Private m_SceneManager As SmartVueSceneManager
        Private m_IsDefaultCondition As Boolean
#End Region

#Region "Public Properties"

        Public ReadOnly Property SceneManager As SmartVueSceneManager
            Get
                Return m_SceneManager
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                If (m_SceneManager Is Nothing) Then
                    ' -1 means the condition is not yet attached to a manager.
                    Return -1
                Else
                    Return m_SceneManager.Conditions.IndexOf(Me)
                End If
            End Get
        End Property

        Public Property IsDefaultCondition As Boolean
            Get
                Return m_IsDefaultCondition
            End Get
            Set(value As Boolean)
                m_IsDefaultCondition = value
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New()
        End Sub

        Public Sub New(ByVal node As XmlNode)
            ' A missing attribute gives an empty name, not the "New Condition" default.
            m_Name.Value = XmlTools.GetAttributeValue("name", node, String.Empty)
        End Sub

#End Region

        Friend Sub SetSceneManager(ByVal manager As SmartVueSceneManager)
            m_SceneManager = manager
        End Sub

#Region "Public Properties"

        Public Property Name As GenericProperty(Of String) Implements ISmartVueEntity.Name
            Get
                Return Me.m_Name
            End Get
            Set(ByVal value As GenericProperty(Of String))
                Me.m_Name = value
            End Set
        End Property

#End Region

#Region "Public Methods"

        Public Sub Remove() Implements ISmartVueEntity.Remove
            m_SceneManager.Conditions.Remove(Me)
        End Sub

        Private Sub GetScenesUsingCondition(ByVal scene As SmartVueScene, ByVal scenesUsingCondition As List(Of ISmartVueEntity))
            For Each child As SmartVueScene In scene.ChildrenScenes
                GetScenesUsingCondition(child, scenesUsingCondition)
            Next
            ' Children are visited first, so descendant scenes are added before their parent;
            ' scenes match by object reference, not by name.
            If (scene.ConditionValue.Value Is Me) Then
                scenesUsingCondition.Add(scene)
            End If
        End Sub

        Public Function NameAlreadyExist(ByVal name As String) As Boolean Implements ISmartVueEntity.NameAlreadyExist
            ' Builds a filter text matching Name.Value against the given name wrapped in double
            ' quotes and reports whether the manager's list returns a match.
            Return (m_SceneManager.Conditions.Find("Name.Value=""" & name & """") IsNot Nothing)
        End Function

#End Region

        Public Overridable Sub WriteXml(ByVal writer As XmlWriter)

            writer.WriteStartElement("Condition")

            ' Only the name is persisted; IsDefaultCondition is not written.
            writer.WriteAttributeString("name", m_Name.Value)

            writer.WriteEndElement()
        End Sub

        Public Overrides Function ToString() As String
            Return m_Name.Value
        End Function
    End Class
End Namespace
