' Defines the root of the simple layout. A layout built through the component manager fills its
' child collection with one header, menu, settings, rolling, edit and footer component, in that
' order. The typed properties then locate each part by scanning the children for the first
' instance of that type rather than keeping their own fields. The serialization constructor does
' not call InitializeComponents, so a restored layout does not get this default set added again.
' Its XML writer adds nothing to the base layout writer.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.SmartSense.Edit.Layout.Components
Imports Braretix.Gpl.SmartSense.Layout.Model.Components
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties


Namespace SmartSense.Layout.Model.Default.Simple
<XmlElementName("SimpleLayout")>
<ObjectXmlWriter(GetType(SmartSenseSimpleLayoutXmlWriter))>
Public Class SmartSenseSimpleLayout
    Inherits SmartSenseLayout

    Public Sub New(componentManager As SmartSenseLayoutComponentManager)

        MyBase.New(componentManager)

        ' InitializeComponents runs only on this path, after the base constructor has taken the
        ' component manager that it draws from.
        Me.InitializeComponents()

    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Overridden only to attach an empty XmlElementName; the getter returns the base property
    ''' unchanged.
    ''' </summary>
    <XmlElementName("")>
    Public Overrides ReadOnly Property ChildNodesProp As GenericProperty(Of TreeNodeComponentCollection(Of SmartSenseLayoutComponent))
        Get
            Return MyBase.ChildNodesProp
        End Get
    End Property

    ''' <summary>
    ''' Each part accessor returns Nothing when no child of that type exists, for example a restored
    ''' layout without one. When several exist, the first in collection order wins.
    ''' </summary>
    Public ReadOnly Property Header As SmartSenseSimpleLayoutHeader
        Get
            Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutHeader).FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property Menu As SmartSenseSimpleLayoutMenu
        Get
            Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutMenu).FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property Settings As SmartSenseSimpleLayoutSettings
        Get
            Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutSettings).FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property Rolling As SmartSenseSimpleLayoutRolling
        Get
            Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutRolling).FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property Edit As SmartSenseSimpleLayoutEdit
        Get
            Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutEdit).FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property Footer As SmartSenseSimpleLayoutFooter
        Get
            Return Me.ChildNodes.OfType(Of SmartSenseSimpleLayoutFooter).FirstOrDefault()
        End Get
    End Property

    Private Sub InitializeComponents()
        Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutHeader)())
        Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutMenu)())
        Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutSettings)())
        Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutRolling)())
        Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutEdit)())
        Me.ChildNodes.Add(Me.ComponentManager.CreateComponent(Of SmartSenseSimpleLayoutFooter)())
    End Sub

End Class

''' <summary>
''' Declares no overrides, so writing is left to SmartSenseLayoutXmlWriter.
''' </summary>
Public Class SmartSenseSimpleLayoutXmlWriter
    Inherits SmartSenseLayoutXmlWriter
End Class


End Namespace
