Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP
  ''' <summary>
  ''' Écrivain de <see cref="BacnetIPNotificationClassResource"/> au format XML.
  ''' </summary>
  Public Class BacnetIPNotificationClassResourceXmlWriter
    Inherits BacnetIPObjectResourceXmlWriter

#Region " Construction / destruction "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' 	Initialise une nouvelle instance de la classe <see cref="BacnetIPNotificationClassResourceXmlWriter"/>.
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
    Public Overloads Property ObjectToWrite() As BacnetIPNotificationClassResource
      Get
        Return CType(MyBase.ObjectToWrite, BacnetIPNotificationClassResource)
      End Get
      Set(ByVal value As BacnetIPNotificationClassResource)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    ''' <summary>
    ''' Accepts only notification classes and their subclasses, matching the cast done by
    ''' ObjectToWrite.
    ''' </summary>
    Public Overrides Function CanWrite(ByVal objectType As System.Type) As Boolean
      Return GetType(BacnetIPNotificationClassResource).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Développe l'écriture personnalisée de <paramref name="prop"/> dans le nœud <paramref name="node"/>.
    ''' </summary>
    ''' <param name="prop">La propriété à écrire.</param>
    ''' <param name="node">Le nœud de destination.</param>
    ''' <remarks>
    ''' Cette méthode peut être redéfinie dans les classes filles afin d'offrir une stratégie
    ''' d'écriture XML personnalisée pour une ou plusieurs propriétés d'un objet.
    ''' </remarks>
    Protected Overrides Sub WritePropertyToXmlNode(ByVal prop As ObjectProperty, ByVal node As System.Xml.XmlNode)
      ' AckRequired is written as a bit string under Configuration; every other property goes to
      ' the base writer.
      If 1 = If(prop Is Me.ObjectToWrite.AckRequired, 1, 0) Then
        ' When AckRequired has no value, nothing is written and the base writer is not called
        ' either, so the element is left out.
        If Not Me.ObjectToWrite.AckRequired.Value Is Nothing Then
          XmlTools.WriteElementValueFromPath(node, "Configuration\AckRequired", Me.ObjectToWrite.AckRequired.Value.GetValuesAsBitString())
        End If

      Else
        MyBase.WritePropertyToXmlNode(prop, node)
      End If

    End Sub
  End Class
End Namespace
