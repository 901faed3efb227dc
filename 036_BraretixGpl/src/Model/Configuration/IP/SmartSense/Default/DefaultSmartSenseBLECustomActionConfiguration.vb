' Defines a BLE custom action group holding three child elements: an index, a display name and an
' enabled flag. The attribute ties the group to the shared BLE group XML writer. The elements are
' created in InitializeProperties and read back by name through the typed properties, so each name
' used there must match the lookup string exactly.
Imports System.Runtime.Serialization

Namespace Model.Configuration.IP.SmartSense.Default

  <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(Common.BLE.BLEGroupElementXmlWriter))>
  Public Class DefaultSmartSenseBLECustomActionConfiguration
    Inherits Configuration.Common.BLE.BLEGroupElement

    ''' <summary>
    ''' Gets the index ble element.
    ''' </summary>
    Public ReadOnly Property Index As Configuration.Common.BLE.BLESignedVariableIntValueElement
      Get
        Return CType(Me.Elements.Value("Index"), Common.BLE.BLESignedVariableIntValueElement)
      End Get
    End Property

    ''' <summary>
    ''' Gets the display name ble element.
    ''' </summary>
    Public ReadOnly Property DisplayName As Configuration.Common.BLE.BLEStringValueElement
      Get
        Return CType(Me.Elements.Value("DisplayName"), Common.BLE.BLEStringValueElement)
      End Get
    End Property

    ''' <summary>
    ''' Gets the Enabled group element.
    ''' </summary>
    Public ReadOnly Property Enabled As Configuration.Common.BLE.BLEBooleanValueElement
      Get
        Return CType(Me.Elements.Value("Enabled"), Common.BLE.BLEBooleanValueElement)
      End Get
    End Property


#Region "Construction"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
      MyBase.New("CustomAction", 1)
    End Sub


    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

#End Region

#Region "Overrides"
    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' The second argument is each element's number within the group; the numbers used are 0, 1
      ' and 4, and the defaults are -1, an empty string and False.
      Me.Elements.Value.Add(New Common.BLE.BLESignedVariableIntValueElement("Index", 0, -1L))
      Me.Elements.Value.Add(New Common.BLE.BLEStringValueElement("DisplayName", 1, String.Empty))
      Me.Elements.Value.Add(New Common.BLE.BLEBooleanValueElement("Enabled", 4, False))

      ' Limits the display name value to 25 characters; this must come after the Add above because
      ' DisplayName finds the element by name.
      CType(Me.DisplayName.Value, [Shared].Properties.ObjectMember).AddAttribute(New [Shared].Properties.MaxLengthAttribute(25))
      Save()
    End Sub

#End Region


  End Class

End Namespace
