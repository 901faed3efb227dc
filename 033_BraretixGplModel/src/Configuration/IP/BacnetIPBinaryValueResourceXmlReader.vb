' Reads binary value resources from XML. Every property goes to the inherited value-resource
' reader except the default value, which is stored as a state word rather than a Boolean.
' ReadPropertyFromXmlNode intercepts that one property, reads it from the matching element under
' Configuration and saves it at once; the binary value writer emits the same Active and Inactive
' words.
Imports System.Xml
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  Public Class BacnetIPBinaryValueResourceXmlReader
    Inherits BacnetIPObjectValueResourceXmlReader

#Region " Construction / destruction "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Initialise une nouvelle instance de la classe <see cref="BacnetIPBinaryValueResourceXmlReader"/>.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub New()
      MyBase.New()
    End Sub

#End Region

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	L'objet que la classe doit lire depuis un fichier XML.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overloads Property ObjectToRead() As BacnetIPBinaryValueResource
      Get
        Return CType(MyBase.ObjectToRead, BacnetIPBinaryValueResource)
      End Get
      Set(ByVal value As BacnetIPBinaryValueResource)
        MyBase.ObjectToRead = value
      End Set
    End Property


    Public Overrides Function CanRead(objectType As System.Type) As Boolean
      Return GetType(BacnetIPBinaryValueResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadPropertyFromXmlNode(prop As ObjectProperty, parentNode As XmlNode)
      ' Identity comparison: only the exact DefaultValue property instance of the object being
      ' read takes this branch, and all other properties keep the base behaviour.
      If (prop Is ObjectToRead.DefaultValue) Then
        ' Valeur true = Active, valeur False = Inactive

        Dim targetPropertyNode As XmlNode
        targetPropertyNode = parentNode.SelectSingleNode("Configuration/" & Me.XmlAttributeResolver.GetXmlPropertyName(prop))
        If Not targetPropertyNode Is Nothing Then
          ' The match ignores case, so 'Active' or 'ACTIVE' gives True and any other text,
          ' including 'Inactive' or an empty element, gives False. A missing element leaves the
          ' current value and its saved state untouched.
          ObjectToRead.DefaultValue.Value = String.Compare(targetPropertyNode.InnerText, "Active", True) = 0
          ObjectToRead.DefaultValue.Save()
        End If

      Else
        MyBase.ReadPropertyFromXmlNode(prop, parentNode)
      End If
    End Sub

  End Class
End Namespace
