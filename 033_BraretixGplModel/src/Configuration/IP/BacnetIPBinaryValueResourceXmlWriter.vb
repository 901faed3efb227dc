' Writes binary value resources to XML on top of the common BACnet/IP object-resource writer. The
' default value is turned from a Boolean into the word Active or Inactive, and every other
' property is written by the base writer. After the base writer's virtual properties, it adds
' InactiveText and ActiveText elements whose wording comes from the resource's format and project.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.REST
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  Public Class BacnetIPBinaryValueResourceXmlWriter
    Inherits BacnetIPObjectResourceXmlWriter

#Region " Construction / destruction "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Initialise une nouvelle instance de la classe <see cref="BacnetIPBinaryValueResourceXmlWriter"/>.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
      MyBase.New()
    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	L'objet que cette classe doit écrire sous forme de fichier XML.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overloads Property ObjectToWrite() As BacnetIPBinaryValueResource
      Get
        Return CType(MyBase.ObjectToWrite, BacnetIPBinaryValueResource)
      End Get
      Set(ByVal value As BacnetIPBinaryValueResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
      Return GetType(BacnetIPBinaryValueResource).IsAssignableFrom(objectType)
    End Function
    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
      If prop Is Me.ObjectToWrite.DefaultValue Then
        Dim propValue As String

        ' True is written as 'Active' and False as 'Inactive', the words the binary value reader
        ' compares against when it reads the default value back.
        propValue = If(ObjectToWrite.DefaultValue.Value, "Active", "Inactive")

        XmlTools.WriteElementValueFromPath(node, "Configuration\" & Me.XmlAttributeResolver.GetXmlPropertyName(prop), propValue)
      Else
        MyBase.WritePropertyToXmlNode(prop, node)
      End If

    End Sub

    ''' <summary>
    ''' Writes the virtual properties to XML node.
    ''' </summary>
    ''' <param name="node">The node.</param>
    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
      ' The base virtual properties are written first, then the two state texts are added under
      ' Configuration.
      MyBase.WriteVirtualPropertiesToXmlNode(node)

      Me.WriteTrueAndFalseTexts(node)
    End Sub

    Private Sub WriteTrueAndFalseTexts(node As XmlNode)
      ' The list must hold at least two entries: index 0 becomes the inactive text and index 1 the
      ' active text, and a shorter list makes the indexing throw ArgumentOutOfRangeException.
      Dim states As List(Of String) = EnumStatesHelper.GetBinaryStatesFromFormat(Me.ObjectToWrite.ResourceFormat, Me.ObjectToWrite.Project)

      XmlTools.WriteElementValueFromPath(node, "Configuration\InactiveText", states(0))
      XmlTools.WriteElementValueFromPath(node, "Configuration\ActiveText", states(1))
    End Sub


  End Class
End Namespace
