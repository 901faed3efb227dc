' A BACnet IP lookup table entry that holds one X/Y pair. Each value is a unit-bearing Single
' property that InitializeProperties registers under a string key, and the typed getters fetch it
' back by that key. The XML readers and writers store each value as the inner text of an "x" or
' "y" element inside "Entry". SetValues and ResetValues write both values together, and HasValues
' reports whether the pair differs from the zero pair.
Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Configuration.IP

    ''' <summary>
    ''' BACnet IP Lookup Table Entry
    ''' </summary>
    <Serializable>
    <XmlElementName("Entry")>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    Public Class BacnetIPLookupTableEntry
        Inherits Braretix.Shared.Properties.Component

#Region "Properties"

#Region "Hidden Properties"

        ''' <summary>
        ''' Name is kept out of both the XML output and the property browser, but the base value is
        ''' still returned unchanged.
        ''' </summary>
        <XmlVisible(False)>
        <Browsable(False)>
        Public Overrides ReadOnly Property Name As Braretix.Shared.Properties.GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

#End Region

        ''' <summary>
        ''' X Value
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.InnerText)>
        <XmlElementName("x")>
        <BindableProperty(False)>
        Public ReadOnly Property XValue As PropertyWithUnits(Of Single)
            Get
                ' The lookup key must match the name passed to AddProperty in InitializeProperties
                ' exactly, or the getter gets no property back.
                Return Me.Properties("XValue")
            End Get
        End Property

        ''' <summary>
        ''' Y Value
        ''' </summary>
        <XmlRepresentation(XmlRepresentation.InnerText)>
        <XmlElementName("y")>
        <BindableProperty(False)>
        Public ReadOnly Property YValue As PropertyWithUnits(Of Single)
            Get
                Return Me.Properties("YValue")
            End Get
        End Property

        <XmlVisible(False)>
        <Browsable(False)>
        Public ReadOnly Property HasValues As Boolean
            Get
                ' HasValues is False only when both values equal 0.0; for example (0, 0.5) gives
                ' True, and so does NaN, because NaN <> 0.0 is True.
                Return Me.XValue.Value <> 0.0 OrElse Me.YValue.Value <> 0.0
            End Get
        End Property

#End Region

#Region "Life cycle"

        ''' <summary>
        ''' Instantiates a new BacnetIPLookupTableEntry
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Instantiates a new BacnetIPLookupTableEntry
        ''' </summary>
        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        ''' <summary>
        ''' Instantiates a new BacnetIPLookupTableEntry
        ''' </summary>
        Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Initializes the object's properties
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' Both properties must be added before the FreezeUnits lines, because those lines go
            ' through the getters, which look up these keys.
            Me.AddProperty(New PropertyWithUnits(Of Single)(Me, "XValue"))
            Me.AddProperty(New PropertyWithUnits(Of Single)(Me, "YValue"))

            ' Freezing the units keeps both values in the units they were created with.
            Me.XValue.FreezeUnits = True
            Me.YValue.FreezeUnits = True
        End Sub

#End Region

#Region "Methods"

        Public Sub SetValues(ByVal xValue As Double, ByVal yValue As Double)
            ' The Double arguments are narrowed to the property's Single type when assigned, so
            ' extra precision is lost.
            Me.XValue.Value = xValue
            Me.YValue.Value = yValue
        End Sub

        Public Sub ResetValues()
            ' After a reset HasValues returns False.
            Me.XValue.Value = 0
            Me.YValue.Value = 0
        End Sub

#End Region
    End Class

End Namespace
