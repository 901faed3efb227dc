' Models application users. An abstract base holds a login name and a full name, and a concrete
' user adds enabled and write-access flags read from an XML definition. The XML constructor starts
' with an empty name and then overwrites it from the document. DefaultUser is a shared instance
' named "Unknown" that is enabled and may write.
Namespace Roles
    Public Class BcpUser
        Inherits User

        Private m_Enabled As Boolean
        Private m_HasWriteAccess As Boolean
        ''' <summary>
        ''' Created once, when the class is first used, and shared by every caller. It is the only
        ''' use of the private constructor, so it is the only instance that skips XML parsing.
        ''' </summary>
        Public Shared ReadOnly DefaultUser As BcpUser = New BcpUser()

        Public ReadOnly Property Enabled As Boolean
            Get
                Return m_Enabled
            End Get
        End Property

        Public ReadOnly Property CanWrite As Boolean
            Get
                Return m_HasWriteAccess
            End Get
        End Property

        Private Sub New()
            MyBase.New("Unknown")
            m_Enabled = True
            m_HasWriteAccess = True
        End Sub

        Public Sub New(ByVal userDefifnition As String)
            ' The base receives an empty name because InitializeFromXml sets the real one right
            ' after. If parsing throws, the constructor throws and no user is returned.
            MyBase.New(String.Empty)

            Me.InitializeFromXml(userDefifnition)
        End Sub

        Private Sub InitializeFromXml(ByVal userDefifnition As String)
            Dim xmlDocument As New System.Xml.XmlDocument()
            ' Clearing the resolver stops LoadXml from fetching external resources, such as DTDs,
            ' that the definition refers to.
            xmlDocument.XmlResolver = Nothing

            xmlDocument.LoadXml(userDefifnition)
            ' The definition must have UserInfo as its root element. Otherwise this node is
            ' Nothing and the SelectSingleNode calls below fail.
            Dim userInfoXmlNode As System.Xml.XmlNode = xmlDocument.SelectSingleNode("UserInfo")

            Me.UserName = Braretix.Shared.Xml.XmlTools.GetAttributeValue("name", userInfoXmlNode)

            Dim baseUserConfigXmlNode As System.Xml.XmlNode = userInfoXmlNode.SelectSingleNode("BaseUserConfig")
            Me.FullName = Braretix.Shared.Xml.XmlTools.GetAttributeValue("fullName", baseUserConfigXmlNode, String.Empty)
            Me.m_Enabled = CBool(Braretix.Shared.Xml.XmlTools.GetAttributeValue("enabled", baseUserConfigXmlNode, True))

            Dim bcpUserConfigXmlNode As System.Xml.XmlNode = userInfoXmlNode.SelectSingleNode("BcpUserConfig")
            ' Like enabled, this flag passes True as the fallback argument, and the result goes
            ' through CBool.
            Me.m_HasWriteAccess = CBool(Braretix.Shared.Xml.XmlTools.GetAttributeValue("enableWrite", bcpUserConfigXmlNode, True))
        End Sub
    End Class

    ''' <summary>
    ''' UserName and FullName have protected setters, so only subclasses can change them after
    ''' construction.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("UserName: {UserName}, FullName: {FullName}")>
    Public MustInherit Class User
        Private m_UserName As String = String.Empty
        Private m_FullName As String = String.Empty

        Public Property UserName() As String
            Get
                Return Me.m_UserName
            End Get

            Protected Set(ByVal value As String)
                Me.m_UserName = value
            End Set
        End Property

        Public Property FullName() As String
            Get
                Return Me.m_FullName
            End Get

            Protected Set(ByVal value As String)
                Me.m_FullName = value
            End Set
        End Property

        Public Sub New(ByVal userName As String)
            MyBase.New()

            Me.UserName = userName
        End Sub
    End Class
End Namespace
