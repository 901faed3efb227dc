' Defines the settings part of the simple layout, which has no properties of its own.
' InitializeProperties only runs the base setup and calls Save, and its writer inherits all
' behaviour from the simple component writer.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.SmartSense.Edit.Layout.Components
Imports Braretix.Gpl.SmartSense.Layout.Model.Components
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties

Namespace SmartSense.Layout.Model.Default.Simple

<XmlElementName("Settings")>
<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutSettingsXmlWriter))>
Public Class SmartSenseSimpleLayoutSettings
    Inherits SmartSenseLayoutSimpleComponent

    Public Sub New(componentManager As ILayoutComponentManager, id As Integer)
        MyBase.New(componentManager, id)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Still overridden so that Save follows base initialization, the same order the rolling
    ''' components use.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Me.Save()
    End Sub

End Class

Public Class SmartSenseSimpleLayoutSettingsXmlWriter
    Inherits SmartSenseLayoutSimpleComponentXmlWriter

End Class

End Namespace
