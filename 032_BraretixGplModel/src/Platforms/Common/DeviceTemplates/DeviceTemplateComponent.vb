Imports Braretix.Shared.Xml

Namespace Platforms.Common.DeviceTemplates
''' <summary>
''' Base descriptor built from one element under Components. The element name becomes Name.
''' </summary>
Public Class DeviceTemplateComponent
    Implements IDeviceTemplateComponent
    ''' <summary>
    ''' Gets the name of this device template component. In most cases it will be one of the declared
    ''' component interface. But optionnaly, it could <br/> be the name of an other component instance.
    ''' </summary>
    Public ReadOnly Property Name As String Implements IDeviceTemplateComponent.Name

    ''' <summary>
    ''' Gets the device resource name if the template component is describing a resource.
    ''' By default this name will be the template component name.
    ''' </summary>
    Public ReadOnly Property DeviceResourceName As String Implements IDeviceTemplateComponent.DeviceResourceName

    Public ReadOnly Property MinimumIndex As Integer Implements IDeviceTemplateComponent.MinimumIndex
    ''' <summary>
    ''' Gets the maximum number of component that can be part of a device template instance.
    ''' </summary>
    Public ReadOnly Property MaximumQuantity As Integer Implements IDeviceTemplateComponent.MaximumQuantity

    Public ReadOnly Property UnlimitedQuantity As Integer Implements IDeviceTemplateComponent.UnlimitedQuantity
        Get
            ' -1 signals no limit, and 0 signals a bounded count held in MaximumQuantity.
            Return If(m_UnlimitedQuantity, -1, 0)
        End Get
    End Property
    Private m_UnlimitedQuantity As Boolean

    Public Sub New(ByVal node As System.Xml.XmlNode, ByVal template As DeviceTemplate)

        Name = node.Name
        ' Read with XmlTools, so keyword expressions in these attributes are not substituted.
        DeviceResourceName = XmlTools.GetAttributeValue("deviceName", node, node.Name)
        MinimumIndex = XmlTools.GetAttributeValue("minimumIndex", node, 0)
        ' A missing maximum allows one component. "Unlimited" in any letter case maps to
        ' Integer.MaxValue. Other values go through CInt, which throws on non-numeric text.
        Dim maxQuantity As String = XmlTools.GetAttributeValue("maximum", node, "1")
        If (String.Equals(maxQuantity, "Unlimited", StringComparison.InvariantCultureIgnoreCase)) Then
            MaximumQuantity = Integer.MaxValue
            m_UnlimitedQuantity = True
        Else
            MaximumQuantity = CInt(maxQuantity)
            m_UnlimitedQuantity = False
        End If

    End Sub

End Class
End Namespace
