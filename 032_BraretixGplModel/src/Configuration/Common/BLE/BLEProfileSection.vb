Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports System
Imports System.Runtime.Serialization

Namespace Configuration.Common.BLE
  ''' <summary>
  ''' Usage: Collection of profile services.
  ''' </summary>
  <XmlElementName("Section")>
  <ObjectXmlWriter(GetType(BLEProfileSectionXmlWriter))>
  Public Class BLEProfileSection
    Inherits Component

    ''' <summary>
    ''' Identifier of a collection of the profile.
    ''' </summary>
    <XmlRepresentation(XmlRepresentation.AsAttribute)>
    Public Overrides ReadOnly Property Name As GenericProperty(Of String)
      Get
        ' Overridden only to attach the Attribute representation, so the name is written as an XML
        ' attribute.
        Return MyBase.Name
      End Get
    End Property

    ''' <summary>
    ''' Services of the profile.
    ''' </summary>
    <XmlElementName("")>
    Public ReadOnly Property Services As GenericProperty(Of BLEServiceCollection)
      Get
        ' The key must match the name registered in InitializeProperties.
        Return DirectCast(Properties("Services"), GenericProperty(Of BLEServiceCollection))
      End Get
    End Property

#Region " Construction "
    ''' <summary>
    ''' Create a new instance.
    ''' </summary>
    Public Sub New()
      ' An empty name is used when no name is given.
      MyBase.New(String.Empty)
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
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub
#End Region

#Region " Initialization "
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' Each section gets its own empty service collection. No two sections share one.
      MyBase.AddProperty(New GenericProperty(Of BLEServiceCollection)(Me, "Services", New BLEServiceCollection))

      ' Runs after the base properties and Services are added, so it covers all of them.
      Me.Save()
    End Sub
#End Region
  End Class
End Namespace
