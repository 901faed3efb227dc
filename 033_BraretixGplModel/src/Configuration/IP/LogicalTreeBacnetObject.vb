' Represents one BACnet object in the logical tree and maps it to and from a flat JSON node. On
' write it notifies the owning LogicalTree. It then puts the type tag, a fixed facet, the object
' identifier split into objInstance and objType, and the name into the extension data. On read it
' rebuilds the identifier and the name from those same keys. JsonCanRead matches this class to
' JSON objects whose "type" is "bacnetObject".
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Braretix.Shared.Serialization.Json

Namespace Configuration.IP
    
    <JsonObject(MemberSerialization:=MemberSerialization.OptIn)> _
    <JsonCanRead("JsonCanRead")> _
    <ObjectXmlWriter(GetType(ComponentXmlWriter))> _
    Public Class LogicalTreeBacnetObject
        Inherits LogicalTreeObjectResource
        Implements ILogicalTreeNode

        #Region " Constants "

        Private Const JsonNodeType As String = "bacnetObject"

        #End Region

        #Region " Members "
        
        ''' <summary>
        ''' This is filled with the extra keys on write and holds them again after a read, where
        ''' OnDeserialized uses them.
        ''' </summary>
        <JsonExtensionData> _
        Private m_ExtraJsonData As IDictionary(Of String, JToken)
        
        #End Region

        #Region " Construction "

        #End Region
        
        #Region " Properties "

        Public ReadOnly Property ObjectIdentifier() As GenericProperty(Of ObjectIdentifier)
            Get
                Return DirectCast(MyBase.Properties("ObjectIdentifier"), GenericProperty(Of ObjectIdentifier))
            End Get
        End Property

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' The property is registered under the key that the ObjectIdentifier property looks
            ' up, with a starting value of Nothing. Save is called once the property exists.
            MyBase.AddProperty(New GenericProperty(Of ObjectIdentifier)(Me, "ObjectIdentifier", Nothing))
            Me.Save()
        End Sub

        #End Region

        #Region " Event Handlers "

        <OnSerializing> _
        Private Sub OnSerializing(ByVal context As StreamingContext)
            ' The node must be attached to a LogicalTree, because Tree is dereferenced before
            ' anything is written.
            Me.Tree.NotifyNodeSerializing(Me)

            'Facet Configured (Read only)
            Dim facet As New JObject()
            facet.Add(New JProperty("precision", 1))

            Me.m_ExtraJsonData = New Dictionary(Of String, JToken)
            Me.m_ExtraJsonData.Add("type", JsonNodeType)
            Me.m_ExtraJsonData.Add("facet", facet)
            ' The identifier is split into two keys. For instance 12, objInstance is 12 and
            ' objType is the ObjectType value cast to an integer.
            Me.m_ExtraJsonData.Add("objInstance", Me.ObjectIdentifier.Value.InstanceId)
            Me.m_ExtraJsonData.Add("objType", CInt(Me.ObjectIdentifier.Value.ObjectType))
            Me.m_ExtraJsonData.Add("name", Me.Name.Value)
        End Sub

        <OnDeserialized> _
        Private Sub OnDeserialized(ByVal context As StreamingContext)
            ' "objType", "objInstance" and "name" must be present. The first two together rebuild
            ' the identifier that OnSerializing split into two keys.
            Dim objType As ObjectType = Me.m_ExtraJsonData("objType").ToObject(Of ObjectType)()
            ' ToObject converts each token, so objType is read back from the integer that
            ' OnSerializing wrote.
            Dim instanceId As Int32 = Me.m_ExtraJsonData("objInstance").ToObject(Of Int32)()
            Me.ObjectIdentifier.Value = New ObjectIdentifier(objType, instanceId)
            Me.Name.Value = Me.m_ExtraJsonData("name").ToObject(Of String)()
        End Sub

        #End Region

        #Region " Methods "

        Public Shared Function JsonCanRead(ByVal jObject As JObject) As Boolean
            ' A JObject with no "type" key compares Nothing and returns False.
            Return String.Equals(CStr(jObject("type")), JsonNodeType)
        End Function

        #End Region
        
    End Class
    
End Namespace
