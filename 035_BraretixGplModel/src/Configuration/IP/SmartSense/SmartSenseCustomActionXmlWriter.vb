Imports System.Xml
Imports Braretix.Shared.ExceptionHandling
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration.IP.SmartSense
  ''' <summary>
  ''' Writes one custom action to XML. The id attribute comes first and the name second.
  ''' </summary>
  Public Class SmartSenseCustomActionXmlWriter
    Inherits ComponentXmlWriter

#Region " Properties "

    ''' <summary>
    ''' Gets or sets the object being written by the <see cref="SmartSenseCustomActionXmlWriter"/>.
    ''' </summary>
    Public Shadows Property ObjectToWrite() As SmartSenseCustomAction
      Get
        ' DirectCast throws if the base object is not a SmartSenseCustomAction.
        Return DirectCast(MyBase.ObjectToWrite, SmartSenseCustomAction)
      End Get
      Set(value As SmartSenseCustomAction)
        MyBase.ObjectToWrite = value
      End Set
    End Property

#End Region

#Region " Construction/Destruction "

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
      MyBase.New()
    End Sub

#End Region

#Region " Methods "

#Region " Checking Methods "

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      ' Subclasses of SmartSenseCustomAction are also accepted.
      Return GetType(SmartSenseCustomAction).IsAssignableFrom(objectType)
    End Function

#End Region

#Region "Writing Methods "

    ''' <summary>
    ''' Writes the virtual properties of the object being written.
    ''' </summary>
    ''' <param name="node">The node element where the custom action action id will be inserted.</param>
    Protected Overrides Sub WriteVirtualPropertiesToXmlNode(node As XmlNode)
      MyBase.WriteVirtualPropertiesToXmlNode(node)

      'Persist the actionId only if the Custom Action is not being computed for CRC data.
      'This is done to avoid recomputing the CRC if the Action ID is reallocated (see SmartSenseCustomActionManager.Save/Cancel).
      If Not ObjectToWrite.IsComputingConfigurationCrcData Then
        ' The id is inserted at attribute position 0. That is why the name is then moved to
        ' position 1.
        XmlTools.InsertAttribute("id", node, ObjectToWrite.ActionId, 0)
      End If

      'Make sure that the name attribute is set after the action Id.
      XmlTools.MoveAttribute("name", node, 1)
    End Sub

#End Region

#End Region

  End Class
End Namespace
