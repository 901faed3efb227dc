Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System
Imports System.Runtime.Serialization

Namespace Configuration.Common.BLE
  ''' <summary>
  ''' Usage: Collection of services to be used by the GPL (references to BLEService definitions).
  ''' </summary>
  <XmlElementName("Profile")>
  <ObjectXmlReader(GetType(BLEProfileXmlReader))>
  <ObjectXmlWriter(GetType(BLEProfileXmlWriter))>
  Public Class BLEProfile
    Inherits Component

    ''' <summary>
    ''' Identifier of a collection of the profile.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        ' Overridden only to attach the Attribute representation, so the profile name is written
        ' as an XML attribute.
        Return MyBase.Name
      End Get
    End Property

    ''' <summary>
    ''' Profile sections.
    ''' </summary>
    <XmlElementName("")>
    Public ReadOnly Property Sections As GenericProperty(Of BLEProfileSectionCollection)
      Get
        ' The key must match the name registered in InitializeProperties.
        Return DirectCast(Properties("Sections"), GenericProperty(Of BLEProfileSectionCollection))
      End Get
    End Property

#Region " Construction "
    ''' <summary>
    ''' Create a new instance.
    ''' </summary>
    Public Sub New()
      ' An empty name is used when no name is given.
      MyBase.new(string.Empty)
    End Sub

    ''' <summary>
    ''' Create a new instance.
    ''' </summary>
    ''' <param name="name">The short name.</param>
    Public Sub New(ByVal name As String)
      MyBase.New(name)
    End Sub
#End Region

#Region " Serialization "
    ''' <summary>
    ''' Serialization constructor.
    ''' </summary>
    ''' <param name="info">Serialization information to be used during de-serialization.</param>
    ''' <param name="context">Serialization context to be used during de-serialization.</param>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
      MyBase.New(info, context)
    End Sub
#End Region

#Region " Initialization "
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' Each profile gets its own empty section collection.
      MyBase.AddProperty(New GenericProperty(Of BLEProfileSectionCollection)(Me, "Sections", New BLEProfileSectionCollection))

      ' Runs after the base properties and Sections are added, so it covers all of them.
      Me.Save()
    End Sub
#End Region
  End Class
End Namespace
