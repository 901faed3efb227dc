Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports Braretix.Gpl.Model.XmlTools
Imports Braretix.Shared.ExtensionMethods
Imports Braretix.Shared.Serialization
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Info.Service.Type
Imports Braretix.Network.Data

Namespace Shapes.Blocks

    ''' <summary>
    ''' An internal composite block i.e. which contains block shapes.
    ''' </summary>
    <Serializable, ContextualHelp(CH.Middleware.CustomBlock)>
    Public Class SimpleCompositeBlock
        Inherits CompositeBlock
        Implements ICollapsibleBlock

#Region " Private variables "
        ''' <summary>
        ''' Helper object implementing the ICollapsibleBlock interface.
        ''' </summary>
        <NonSerialized()>
        Private m_CollapseHelper As New CollapsibleBlockHelper(Me)
#End Region

#Region " Public properties "

        ''' <summary>
        ''' Returns the programmatic name of this shape in the current document.
        ''' </summary>
        Public Overrides ReadOnly Property ProgrammaticName() As String
            Get
                ' An empty or missing user name falls back to the fixed name, so clearing
                ' UserProgrammaticName restores "Custom Block".
                If String.IsNullOrEmpty(UserProgrammaticName) Then Return "Custom Block"
                Return UserProgrammaticName
            End Get
        End Property

        ''' <summary>
        ''' Shown in the grid as ProgrammaticName. The read-only ProgrammaticName above is the
        ''' effective value, including the fallback.
        ''' </summary>
        <DisplayName("ProgrammaticName")>
        <Category("Design")>
        <Description("The overridable programmatic name of the object.")>
        <DefaultValue("")>
        Public Property UserProgrammaticName() As String
            Get
                ' Returns an empty string when the property has not been added yet, for example if
                ' read before CreateProperties has run. The setter has no such guard and needs the
                ' property to exist.
                If Not Properties.Contains("UserProgrammaticName") Then Return String.Empty
                Return CStr(Properties("UserProgrammaticName").Value)
            End Get
            Set(value As String)
                Properties("UserProgrammaticName").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the image corresponding to the concrete shape type.
        ''' </summary>
        Protected Overloads Overrides Function InternalGetImage() As Image
            ' Needed for the "Add Service" dialog when using the composite block as a remote block model.
            Return GetBlockImage("CustomBlock")
        End Function

        ''' <summary>
        ''' Gets a value indicating whether this shape has a in-place editor.
        ''' </summary>
        ''' <remarks>
        '''     This implementation returns always <c>True</c>. Provided that its header-model definition item is also
        '''     <c>True</c>, the custom block is always allowed expose a view of its internal shapes.  Derived classes that
        '''     need to enforce context-dependent exposure restrictions, such as within a remote block model (<c>SNVT</c>
        '''     file) should override this property.
        ''' </remarks>
        Public Overrides ReadOnly Property CanExposeInternalView() As Boolean
            Get
                ' Inside another composite block this defers to that block. A restriction set at
                ' any outer level therefore applies to every nested level, and only a block
                ' outside any composite returns True unconditionally.
                If TypeOf Document Is CompositeBlock Then
                    Return CType(Document, CompositeBlock).CanExposeInternalView
                End If
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether internal shapes can be manipulated or not.
        ''' </summary>
        ''' <remarks>
        '''     This implementation always returns <c>True</c>.  Derived classes that must enforce restrictions to
        '''     its internal shapes manipulation should override this property.
        ''' </remarks>
        <Browsable(False)>
        Public Overrides ReadOnly Property UserCustomizable() As Boolean
            Get
                ' Same rule as CanExposeInternalView: a nested block takes its parent's value, and
                ' a block outside any composite is customizable.
                If TypeOf Document Is CompositeBlock Then
                    Return CType(Document, CompositeBlock).UserCustomizable
                End If
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating a composite block does not require any port connection
        '''     to run
        ''' </summary>
        ''' <remarks>
        '''     This property must be overridden to enforce a minimum connection requirement
        '''     on this composite block
        ''' </remarks>
        Public Overrides ReadOnly Property RequiresAtLeastOneConnection() As Boolean
            Get
                ' False lets this block run with none of its ports connected. Override to require
                ' a connection.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the shape should be sent to the deserialization constructor during
        '''     clipboard paste operations.
        ''' </summary>
        Protected Overrides ReadOnly Property DeserializeAtConstruction() As Boolean
            Get
                ' False keeps clipboard pastes of this block away from the deserialization
                ' constructor.
                Return False
            End Get
        End Property

        ''' <summary>
        '''     Gets or sets the collapsed state of the SimpleCompositeBlock. A value indicating whether the block
        '''     should be displayed in a minimal view where only one port is visible.
        ''' </summary>
        ''' <remarks> For more details, <seealso cref="CollapsibleBlockHelper.Collapsed" />.</remarks>
        <DCDescription("Specifies whether the block should be displayed in a minimal view where only one port is visible.")>
        <Browsable(True)>
        <DefaultValue(False)>
        <DCCategory("General_CategoryAttribute_Layout")>
        Public Property Collapsed As Boolean Implements ICollapsibleBlock.Collapsed
            Get
                ' m_CollapseHelper is not serialized. Its initializer runs in both constructors,
                ' so a deserialized block gets a new helper bound to itself.
                Return m_CollapseHelper.Collapsed
            End Get
            Set(ByVal value As Boolean)
                m_CollapseHelper.Collapsed = value
            End Set
        End Property

        <Browsable(False)>
        Public ReadOnly Property CollapsedProperty As BooleanProperty Implements ICollapsibleBlock.CollapsedProperty
            Get
                Return m_CollapseHelper.CollapsedProperty
            End Get
        End Property

#End Region

#Region " Constructor / Destructor "

        ''' <summary>
        ''' Creates a new instance of the Block object.
        ''' </summary>
        Public Sub New()
            Width = 156
        End Sub

        ''' <summary>
        ''' Deserialization constructor.
        ''' </summary>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)

            ' Shps is required. GetValue throws SerializationException when it is absent, and this
            ' call is outside the Try below, so the load fails.
            SetShapeCollection(CType(info.GetValue("Shps", GetType(ShapeCollection)), ShapeCollection))

            Dim pageSetupInfo As DrawingDocumentPageSetupInfo = Nothing
            ' When there is no PageSetup entry, pageSetupInfo stays Nothing and the PS page size
            ' is read instead.
            SerializationTools.TryGetElementInSerializationInfo(info, "PageSetup", pageSetupInfo, Nothing)

            If pageSetupInfo IsNot Nothing Then
                SetPageSetup(pageSetupInfo)
            Else
                TryGetPageSizeLegacySerializationInfo(info)
            End If

            ' The DP entry is optional. If reading it throws SerializationException, the exception
            ' is caught and the block still loads, but no exported ports are restored from the
            ' stream.
            Try
                Dim obPorts As ArrayList = CType(info.GetValue("DP", GetType(ArrayList)), ArrayList)
                For Each Port As Port In obPorts
                    ' Only exported ports are kept. GetObjectData writes only these two types
                    ' under DP, so both sides must keep the key and the types in step.
                    If TypeOf Port Is ExportedInputPort Then
                        InputPorts.Add(Port)
                    ElseIf TypeOf Port Is ExportedOutputPort Then
                        OutputPorts.Add(Port)
                    End If
                Next
            Catch ex As Runtime.Serialization.SerializationException

            End Try
        End Sub

        Private Sub TryGetPageSizeLegacySerializationInfo(info As Runtime.Serialization.SerializationInfo)
            Dim pageSizeSerialized As Size? = Nothing
            ' PS holds only a size. It is applied to the existing PageSetup instead of replacing
            ' it. With no PS entry either, PageSetup is left untouched.
            SerializationTools.TryGetElementInSerializationInfo(info, "PS", pageSizeSerialized, Nothing)

            If pageSizeSerialized.HasValue Then
                PageSetup.SetSerializedPageSizeValue(pageSizeSerialized.Value)
            End If
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Creates the block properties.
        ''' </summary>
        Protected Overrides Sub CreateProperties()
            MyBase.CreateProperties()

            ' UserProgrammaticName reads and writes this property by this exact key. The base
            ' properties are created first.
            Properties.Add(New StringProperty("UserProgrammaticName", String.Empty, String.Empty))
            ' Starts False, matching the DefaultValue declared on Collapsed.
            Properties.Add(New BooleanProperty("Collapsed", False))
        End Sub

        ''' <summary>
        ''' Populates the serialization info used to serialize the object.
        ''' </summary>
        Protected Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.GetObjectData(info, context)

            info.AddValue("Shps", Shapes)
            info.AddValue("PageSetup", PageSetup)

            If Shapes Is Nothing Then Throw New ApplicationException("Child shape(s) must be set before serialization.")

            ' Input and output exported ports are written together as one list under DP. The
            ' deserialization constructor splits them back by type.
            Dim obPorts As New ArrayList
            For Each InputPort As IInputPort In InputPorts
                If TypeOf InputPort Is ExportedInputPort Then obPorts.Add(InputPort)
            Next InputPort

            For Each OutputPort As IOutputPort In OutputPorts
                If TypeOf OutputPort Is ExportedOutputPort Then obPorts.Add(OutputPort)
            Next OutputPort

            info.AddValue("DP", obPorts, GetType(ArrayList))
        End Sub

        ''' <summary>
        ''' Clones the shape.
        ''' </summary>
        Public Overrides Function Clone() As Shape
            Dim Shp As New SimpleCompositeBlock

            ' Both copy steps run on a fresh instance, whose constructor has already set the
            ' default width and created its own collapse helper.
            CopyCompositeBlockContent(Shp)
            CopyShapeProperties(Shp)

            Return Shp
        End Function

        Protected Overrides Sub OnDevicePlatformChanged(e As EventArgs)
            ' Nothing is passed as the event arguments to both the before and after notifications.
            OnBeforeDevicePlatformChange(Nothing)

            ' MyBase is called so that the child loop in this class's AssignResources is skipped.
            ' Children are reached through NotifyDevicePlatformChanged below instead.
            MyBase.AssignResources()

            For Each child As Shape In Shapes
                child.NotifyDevicePlatformChanged(e)
            Next

            OnAfterDevicePlatformChange(Nothing)
        End Sub

        ''' <summary>
        ''' Used to assign resource indexes to block shapes.
        ''' </summary>
        Friend Overrides Sub AssignResources()
            ' This block's own resources are handled before its children's, here and in
            ' DeassignResources.
            MyBase.AssignResources()

            ' The composite block will be treated as a leaf for the re-numbering algorithm, thus we also need to explicitly handle
            '   the resource assignment of its children.
            For Each blockShape As Block In From objShp As Shape In Shapes Where TypeOf objShp Is Block
                blockShape.AssignResources()
            Next
        End Sub

        ''' <summary>
        ''' Releases resources.
        ''' </summary>
        Friend Overrides Sub DeassignResources()
            MyBase.DeassignResources()

            ' The composite block will be treated as a leaf for the re-numbering algorithm, thus we also need to explicitly handle
            '   the resource assignment of its children.
            For Each blockShape As Block In From objShp As Shape In Shapes Where TypeOf objShp Is Block
                blockShape.DeassignResources()
            Next
        End Sub

        ''' <summary>
        ''' Determines if the block shape can be collapsed or not.
        ''' </summary>
        ''' <returns>A boolean indicating whether the block shape can be collapsed or not.</returns>
        ''' <remarks>Please see the <c>ICollapsibleShape</c> interface.</remarks>
        Public Overridable Function CanCollapse() As Boolean Implements ICollapsibleBlock.CanCollapse
            ' The three ICollapsibleBlock members only delegate to the helper. Overrides that
            ' bypass it also bypass its rules.
            Return m_CollapseHelper.CanCollapse()
        End Function

        ''' <summary>
        ''' Returns the port to display when the shape is collapsed.
        ''' </summary>
        ''' <returns>The port to be displayed when <see cref="Collapsed"/> has a value of true.</returns>
        ''' <remarks>Please see the <c>ICollapsibleShape</c> interface.</remarks>
        Public Overridable Function GetCollapsedPort() As IPort Implements ICollapsibleBlock.GetCollapsedPort
            Return m_CollapseHelper.GetCollapsedPort()
        End Function

        ''' <summary>
        ''' Returns the text that should be displayed when the shape is collapsed.
        ''' </summary>
        ''' <returns>The string to be displayed when <see cref="Collapsed"/> has a value of true.</returns>
        ''' <remarks>Please see the <c>ICollapsibleShape</c> interface.</remarks>
        Public Overridable Function GetCollapsedPortText() As String Implements ICollapsibleBlock.GetCollapsedPortText
            Return m_CollapseHelper.GetCollapsedPortText()
        End Function

        ''' <summary>
        ''' Specify the parent document for this shape.
        ''' </summary>
        Friend Overrides Sub SetDocument(document As IDrawingDocument)
            MyBase.SetDocument(document)

            ' When loaded from the clipboard, the measurement setting
            '   must be manually assigned, otherwise we break the system
            '   of measurement update that relies on the measurement setting property changed event
            ' The MeasurementSystem property setter will not cause the block to be marked as modified
            If Project IsNot Nothing Then
                ' Only direct children are updated. Shapes nested inside a child composite are not
                ' visited here, and nothing is assigned while Project is Nothing.
                For Each numericProp As IMeasurementConvertible In Shapes.OfType(Of IMeasurementConvertible)
                    numericProp.MeasurementSystem = Project.MeasurementSystem
                Next
            End If
        End Sub
#End Region

    End Class
End Namespace
