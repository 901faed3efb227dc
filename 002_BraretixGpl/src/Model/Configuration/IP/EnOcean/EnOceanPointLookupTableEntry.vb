' Defines one XML "Entry" of an EnOcean point lookup table: a component holding an integer pair, X
' and Y, written as XML attributes. The inherited Name is hidden from property grids and from XML
' output, so an entry is written as just its two values.
Imports System.Xml.Serialization
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties


Namespace Model.Configuration.IP.EnOcean

    <XmlElementName("Entry")>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class EnOceanPointLookupTableEntry
        Inherits Component

#Region "Shared declarations"


#End Region


#Region "Protected constructors and destructors"

#End Region


#Region "Public constructors and destructors"

#End Region


#Region "Public properties"

        ''' <summary>
        ''' This override only attaches the attributes; the value still comes from the base class.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        <XmlVisible(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property X As GenericProperty(Of Integer)
            Get
                ' Looks up the property registered under the key "X" in InitializeProperties. The
                ' cast holds only while that registration creates a GenericProperty(Of Integer).
                Return DirectCast(Properties("X"), GenericProperty(Of Integer))
            End Get
        End Property

        <XmlRepresentation(XmlRepresentation.Attribute)>
        Public ReadOnly Property Y As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties("Y"), GenericProperty(Of Integer))
            End Get
        End Property

#End Region


#Region "Public events"

#End Region


#Region "Methods"

#End Region


#Region "Abstract overrides"

        ''' <summary>
        ''' Initializes the properties.
        ''' </summary>
        ''' <remarks>This should be overriden to initialize the properties in the correct order, since classes like
        ''' custom forms rely on the order of the properties colleciton to layout the user interface.</remarks>
        Protected Overrides Sub InitializeProperties()

            ' The base properties are added first and then X and Y, in that order, which fixes
            ' their position in the properties collection.
            MyBase.InitializeProperties()

            AddProperty(New GenericProperty(Of Integer)(Me, "X"))
            AddProperty(New GenericProperty(Of Integer)(Me, "Y"))
        End Sub

#End Region


#Region "Private methods"

#End Region

    End Class

End Namespace
