' Declares the advanced-layout controls for SmartSense screens (setpoint editor, image,
' enumeration and numeric viewers), their XML writers, and the advanced layout root that holds
' views. Each control keeps its settings in GenericProperty objects that InitializeProperties
' creates, registers with AddProperty and then finalises with one Save call after all of them are
' added. Class attributes give the XML element name of each control and the writer type used to
' serialise it. The enumeration viewer's writer reads the display mode to decide which image and
' text settings reach the XML. The advanced layout refuses any child that is not a view.
Imports System.ComponentModel
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Gpl.Model.Platforms.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense.Default

Namespace SmartSense.Layout.Model.Default.Advanced

    ''' <summary>
    ''' Uses the shared control writer rather than a dedicated one, so none of its properties goes
    ''' through a mode-based filter like the enumeration viewer's.
    ''' </summary>
    <XmlElementName("TemperatureSetpointEditor")>
    <ObjectXmlWriter(GetType(SmartSenseLayoutControlXmlWriter))>
    Public Class SmartSenseTemperatureSetpointEditor
        Inherits SmartSenseLayoutControl


        ''' <summary>
        ''' Backing field stays Nothing until InitializeProperties runs; the property is registered
        ''' under the name "BoundSetpointValue" but written to XML as the element
        ''' BoundSetpointRegister.
        ''' </summary>
        Private m_BoundSetpointValueProp As GenericProperty(Of SmartSenseLayoutValueReference)
        <XmlElementName("BoundSetpointRegister")>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        Public ReadOnly Property BoundSetpointValue As GenericProperty(Of SmartSenseLayoutValueReference)
            Get
                Return Me.m_BoundSetpointValueProp
            End Get
        End Property

        ''' <summary>
        ''' Second binding for the measured temperature, registered as "BoundTemperatureValue" and
        ''' written as BoundTemperatureRegister; it gets its own reference object, separate from the
        ''' setpoint binding.
        ''' </summary>
        Private m_BoundTemperatureValueProp As GenericProperty(Of SmartSenseLayoutValueReference)
        <XmlElementName("BoundTemperatureRegister")>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        Public ReadOnly Property BoundTemperatureValue As GenericProperty(Of SmartSenseLayoutValueReference)
            Get
                Return Me.m_BoundTemperatureValueProp
            End Get
        End Property

        ''' <summary>
        ''' The DefaultValue attribute declares -1 for Decimals; the GenericProperty itself is
        ''' created without an explicit initial value.
        ''' </summary>
        Private m_DecimalsProp As GenericProperty(Of Integer)
        <DefaultValue(-1)>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        Public ReadOnly Property Decimals As GenericProperty(Of Integer)
            Get
                Return Me.m_DecimalsProp
            End Get
        End Property

        Private m_IncrementProp As GenericProperty(Of Single)
        <DefaultValue(1.0)>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        Public ReadOnly Property Increment As GenericProperty(Of Single)
            Get
                Return Me.m_IncrementProp
            End Get
        End Property

        ''' <summary>
        ''' Constructor for new controls; id is passed unchanged to the base control along with the
        ''' component manager.
        ''' </summary>
        Public Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
            MyBase.New(componentManager, id)
        End Sub

        ''' <summary>
        ''' Deserialisation constructor; it adds nothing beyond the base, so any restored state
        ''' comes from the base class handling info and context.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Calls the base first so inherited properties are registered before this class's four;
        ''' Save runs only after all four AddProperty calls, so it sees the full property set.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' A new SmartSenseLayoutValueReference is created per instance, so two editors never
            ' share one binding object.
            Me.m_BoundSetpointValueProp = New GenericProperty(Of SmartSenseLayoutValueReference)(Me, "BoundSetpointValue", New SmartSenseLayoutValueReference())
            MyBase.AddProperty(Me.m_BoundSetpointValueProp)

            Me.m_BoundTemperatureValueProp = New GenericProperty(Of SmartSenseLayoutValueReference)(Me, "BoundTemperatureValue", New SmartSenseLayoutValueReference())
            MyBase.AddProperty(Me.m_BoundTemperatureValueProp)

            Me.m_DecimalsProp = New GenericProperty(Of Integer)(Me, "Decimals")
            MyBase.AddProperty(Me.m_DecimalsProp)

            Me.m_IncrementProp = New GenericProperty(Of Single)(Me, "Increment")
            MyBase.AddProperty(Me.m_IncrementProp)

            Me.Save()
        End Sub

    End Class

    ''' <summary>
    ''' Writer for enumeration viewers that leaves out image and text settings the chosen display
    ''' mode does not use.
    ''' </summary>
    Public Class SmartSenseGenericEnumerationViewerXmlWriter
        Inherits SmartSenseLayoutControlXmlWriter

        ''' <summary>
        ''' Narrows the base ObjectToWrite with DirectCast; the getter throws if the base holds an
        ''' object that is not a SmartSenseGenericEnumerationViewer.
        ''' </summary>
        Public Overloads Property ObjectToWrite As SmartSenseGenericEnumerationViewer
            Get
                Return DirectCast(MyBase.ObjectToWrite, SmartSenseGenericEnumerationViewer)
            End Get
            Set(value As SmartSenseGenericEnumerationViewer)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' IsAssignableFrom also accepts subclasses of the enumeration viewer, so derived viewers
        ''' use this writer too.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(SmartSenseGenericEnumerationViewer).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Select Case True runs the first case whose expression is True; Is compares references,
        ''' so prop must be the exact GenericProperty instance the viewer exposes. Example: with
        ''' DiplayMode TextOnly, ImageSet and TextPosition return early and are not written, while
        ''' BoundValue and DiplayMode reach the base writer.
        ''' </summary>
        Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)
            Select Case True
                Case prop Is Me.ObjectToWrite.ImageSet
                    ' ImageSet is written only when the mode shows an image, that is ImageOnly or
                    ' TextAndImage.
                    If Not {SmartSenseEnumDisplayMode.ImageOnly, SmartSenseEnumDisplayMode.TextAndImage}.Contains(Me.ObjectToWrite.DiplayMode.Value) Then
                        Exit Sub
                    End If

                Case prop Is Me.ObjectToWrite.TextPosition
                    ' TextPosition matters only when text and image appear together, so every
                    ' other mode skips it.
                    If Me.ObjectToWrite.DiplayMode.Value <> SmartSenseEnumDisplayMode.TextAndImage Then
                        Exit Sub
                    End If

            End Select

            ' Reached by every property that no case rejected, including all properties with no
            ' case of their own.
            MyBase.WritePropertyToXmlNode(prop, node)
        End Sub
    End Class

    ''' <summary>
    ''' Adds nothing to the shared control writer; the image viewer's attribute names it.
    ''' </summary>
    Public Class SmartSenseGenericImageViewerXmlWriter
        Inherits SmartSenseLayoutControlXmlWriter

    End Class

    <XmlElementName("ImageViewer")>
    <ObjectXmlWriter(GetType(SmartSenseGenericImageViewerXmlWriter))>
    Public Class SmartSenseGenericImageViewer
        Inherits SmartSenseLayoutControl


        ''' <summary>
        ''' Created without an initial value, unlike the bound value references, so the image
        ''' reference can start as Nothing.
        ''' </summary>
        Private m_ImageProp As GenericProperty(Of SmartSenseLayoutImageReference)
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        Public ReadOnly Property Image As GenericProperty(Of SmartSenseLayoutImageReference)
            Get
                Return Me.m_ImageProp
            End Get
        End Property

        Public Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
            MyBase.New(componentManager, id)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Base properties are registered first; Save runs after the single Image property is
        ''' added.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.m_ImageProp = New GenericProperty(Of SmartSenseLayoutImageReference)(Me, "Image")
            MyBase.AddProperty(Me.m_ImageProp)

            Me.Save()
        End Sub

    End Class

    ''' <summary>
    ''' Viewer that shows a bound value as text, image or both according to DiplayMode; its writer
    ''' filters ImageSet and TextPosition on that mode.
    ''' </summary>
    <XmlElementName("EnumerationViewer")>
    <ObjectXmlWriter(GetType(SmartSenseGenericEnumerationViewerXmlWriter))>
    Public Class SmartSenseGenericEnumerationViewer
        Inherits SmartSenseLayoutControl


        Private m_BoundValueProp As GenericProperty(Of SmartSenseLayoutValueReference)
        <XmlElementName("BoundRegister")>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        Public ReadOnly Property BoundValue As GenericProperty(Of SmartSenseLayoutValueReference)
            Get
                Return Me.m_BoundValueProp
            End Get
        End Property

        ''' <summary>
        ''' The misspelt name DiplayMode is also the registered property name and the member the
        ''' writer reads; ValueRepresentation.AsString stores the enum by name. The declared default
        ''' is TextOnly.
        ''' </summary>
        Private m_DiplayModeProp As GenericProperty(Of SmartSenseEnumDisplayMode)
        <DefaultValue(SmartSenseEnumDisplayMode.TextOnly)>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        <ValueRepresentation(ValueRepresentation.AsString)>
        Public ReadOnly Property DiplayMode As GenericProperty(Of SmartSenseEnumDisplayMode)
            Get
                Return Me.m_DiplayModeProp
            End Get
        End Property

        Private m_ImageSetProp As GenericProperty(Of SmartSenseLayoutImageSetReference)
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        Public ReadOnly Property ImageSet As GenericProperty(Of SmartSenseLayoutImageSetReference)
            Get
                Return Me.m_ImageSetProp
            End Get
        End Property

        ''' <summary>
        ''' Written only in TextAndImage mode; Left is the declared default.
        ''' </summary>
        Private m_TextPositionProp As GenericProperty(Of SmartSenseImageTextPosition)
        <DefaultValue(SmartSenseImageTextPosition.Left)>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        <ValueRepresentation(ValueRepresentation.AsString)>
        Public ReadOnly Property TextPosition As GenericProperty(Of SmartSenseImageTextPosition)
            Get
                Return Me.m_TextPositionProp
            End Get
        End Property

        Public Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
            MyBase.New(componentManager, id)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Registers BoundValue with a fresh reference object, then display mode, image set and
        ''' text position, and calls Save after the last one.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.m_BoundValueProp = New GenericProperty(Of SmartSenseLayoutValueReference)(Me, "BoundValue", New SmartSenseLayoutValueReference())
            MyBase.AddProperty(Me.m_BoundValueProp)

            Me.m_DiplayModeProp = New GenericProperty(Of SmartSenseEnumDisplayMode)(Me, "DiplayMode")
            MyBase.AddProperty(Me.m_DiplayModeProp)

            Me.m_ImageSetProp = New GenericProperty(Of SmartSenseLayoutImageSetReference)(Me, "ImageSet")
            MyBase.AddProperty(Me.m_ImageSetProp)

            Me.m_TextPositionProp = New GenericProperty(Of SmartSenseImageTextPosition)(Me, "TextPosition")
            MyBase.AddProperty(Me.m_TextPositionProp)

            Me.Save()
        End Sub

    End Class

    <XmlElementName("NumericViewer")>
    <ObjectXmlWriter(GetType(SmartSenseGenericNumericViewerXmlWriter))>
    Public Class SmartSenseGenericNumericViewer
        Inherits SmartSenseLayoutControl


        Private m_BoundValueProp As GenericProperty(Of SmartSenseLayoutValueReference)
        <XmlElementName("BoundRegister")>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        Public ReadOnly Property BoundValue As GenericProperty(Of SmartSenseLayoutValueReference)
            Get
                Return Me.m_BoundValueProp
            End Get
        End Property

        ''' <summary>
        ''' US and SI units are kept as separate properties, each declared with NoUnits as default
        ''' and stored by enum name.
        ''' </summary>
        Private m_UsUnitProp As GenericProperty(Of Network.Data.Units.EngineeringUnits)
        <DefaultValue(Network.Data.Units.EngineeringUnits.NoUnits)>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        <ValueRepresentation(ValueRepresentation.AsString)>
        Public ReadOnly Property UsUnit As GenericProperty(Of Network.Data.Units.EngineeringUnits)
            Get
                Return Me.m_UsUnitProp
            End Get
        End Property

        Private m_SiUnitProp As GenericProperty(Of Network.Data.Units.EngineeringUnits)
        <DefaultValue(Network.Data.Units.EngineeringUnits.NoUnits)>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        <ValueRepresentation(ValueRepresentation.AsString)>
        Public ReadOnly Property SiUnit As GenericProperty(Of Network.Data.Units.EngineeringUnits)
            Get
                Return Me.m_SiUnitProp
            End Get
        End Property

        Private m_DecimalsProp As GenericProperty(Of Integer)
        <DefaultValue(-1)>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        Public ReadOnly Property Decimals As GenericProperty(Of Integer)
            Get
                Return Me.m_DecimalsProp
            End Get
        End Property

        Private m_IncrementProp As GenericProperty(Of Single)
        <DefaultValue(1.0)>
        <XmlRepresentation(XmlRepresentation.AsNodeElement)>
        Public ReadOnly Property Increment As GenericProperty(Of Single)
            Get
                Return Me.m_IncrementProp
            End Get
        End Property

        Public Sub New(ByVal componentManager As ILayoutComponentManager, ByVal id As Integer)
            MyBase.New(componentManager, id)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Same pattern as the setpoint editor, with one bound value plus two unit properties ahead
        ''' of Decimals and Increment.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            Me.m_BoundValueProp = New GenericProperty(Of SmartSenseLayoutValueReference)(Me, "BoundValue", New SmartSenseLayoutValueReference())
            MyBase.AddProperty(Me.m_BoundValueProp)

            Me.m_UsUnitProp = New GenericProperty(Of Network.Data.Units.EngineeringUnits)(Me, "UsUnit")
            MyBase.AddProperty(Me.m_UsUnitProp)

            Me.m_SiUnitProp = New GenericProperty(Of Network.Data.Units.EngineeringUnits)(Me, "SiUnit")
            MyBase.AddProperty(Me.m_SiUnitProp)

            Me.m_DecimalsProp = New GenericProperty(Of Integer)(Me, "Decimals")
            MyBase.AddProperty(Me.m_DecimalsProp)

            Me.m_IncrementProp = New GenericProperty(Of Single)(Me, "Increment")
            MyBase.AddProperty(Me.m_IncrementProp)

            Me.Save()
        End Sub

    End Class

    ''' <summary>
    ''' Adds no overrides, so numeric viewers are written exactly as the shared control writer
    ''' writes them.
    ''' </summary>
    Public Class SmartSenseGenericNumericViewerXmlWriter
        Inherits SmartSenseLayoutControlXmlWriter


    End Class

    ''' <summary>
    ''' Root of an advanced layout; its direct children are limited to SmartSenseLayoutView
    ''' components.
    ''' </summary>
    <XmlElementName("AdvancedLayout")>
    Public Class SmartSenseAdvancedLayout
        Inherits SmartSenseLayout


        ''' <summary>
        ''' Renames the inherited child collection to the XML element Views without changing its
        ''' contents.
        ''' </summary>
        <XmlElementName("Views")>
        Public Overrides ReadOnly Property ChildNodesProp As GenericProperty(Of TreeNodeComponentCollection(Of SmartSenseLayoutComponent))
            Get
                Return MyBase.ChildNodesProp
            End Get
        End Property

        Public Sub New(ByVal componentManager As SmartSenseLayoutComponentManager)
            MyBase.New(componentManager)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Runs before a child is added; throwing here stops the addition, and the base handler is
        ''' reached only for views. Adding a numeric viewer directly fails with "Only components of
        ''' type SmartSenseLayoutView can be added to a SmartSenseAdvancedLayout."
        ''' </summary>
        Protected Overrides Sub OnChildNodeAdding(ByVal sender As Object, ByVal e As Braretix.Shared.Collections.CancelPowerListEventArgs(Of SmartSenseLayoutComponent))
            If Not TypeOf e.Element Is SmartSenseLayoutView Then
                Throw New LayoutContainerAdditionException(Me, e.Element, $"Only components of type {NameOf(SmartSenseLayoutView)} can be added to a {Me.GetType().Name}.")
            End If

            MyBase.OnChildNodeAdding(sender, e)

        End Sub
    End Class

End Namespace
