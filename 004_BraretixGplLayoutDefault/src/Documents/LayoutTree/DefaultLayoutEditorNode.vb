' Describes one editable variable as a leaf node of the layout tree: a name, formula-driven
' display settings (visibility, enablement, read-only state, normal and editing colors) and a
' change-handler function. InitializeProperties registers each setting in the inherited property
' collection under a string key, and each typed getter looks it up again by that key with a cast,
' so keys and types must agree in both places. The four color properties get a conversion
' attribute backed by CanConvertPropertyValue and ConvertPropertyValue, so strings and primitive
' numbers can be turned into Color values. The container interfaces' Notify methods forward to
' overridable On methods, which raise the matching events. When a formula fails to resolve, the
' affected property is forced to a fallback value before the event is raised.
Imports Braretix.Gpl.UI
Imports Braretix.Shared.Collections
Imports Braretix.Shared.ObjectRead.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Tools
Imports System.Drawing

Namespace Documents.LayoutTree
    <XmlElementName("EditorNode")>
    <ObjectXmlReader(GetType(ComponentXmlReader))>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class DefaultLayoutEditorNode
        Inherits GenericLayoutNode
        Implements IExpressionPropertyContainer
        Implements IExpressionFormulaPropertyContainer
        Implements IExpressionFunctionPropertyContainer

        ''' <summary>
        ''' OfType is deferred, so each enumeration filters the property collection as it is at that
        ''' moment.
        ''' </summary>
        Protected ReadOnly Property ExpressionProperties As IEnumerable(Of IExpressionProperty) Implements IExpressionPropertyContainer.ExpressionProperties
            Get
                Return Properties.OfType(Of IExpressionProperty)()
            End Get
        End Property

        Protected ReadOnly Property FormulaProperties As IEnumerable(Of IExpressionFormulaProperty) Implements IExpressionFormulaPropertyContainer.FormulaProperties
            Get
                Return Properties.OfType(Of IExpressionFormulaProperty)()
            End Get
        End Property

        Protected ReadOnly Property FunctionProperties As IEnumerable(Of IExpressionFunctionProperty) Implements IExpressionFunctionPropertyContainer.FunctionProperties
            Get
                Return Properties.OfType(Of IExpressionFunctionProperty)()
            End Get
        End Property

        ''' <summary>
        ''' Gets the variable name property.
        ''' </summary>
        Public ReadOnly Property VariableName As GenericProperty(Of String)
            Get
                ' The key must match the name used in InitializeProperties. The cast throws
                ' InvalidCastException if the entry stored under that key has a different property
                ' type.
                Return DirectCast(Properties("VariableName"), GenericProperty(Of String))
            End Get
        End Property

        ''' <summary>
        ''' Gets the visible property.
        ''' </summary>
        Public ReadOnly Property Visible As ExpressionFormulaProperty(Of Boolean)
            Get
                ' Defaults to True (see InitializeProperties). A formula error also forces True.
                Return DirectCast(Properties("Visible"), ExpressionFormulaProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Gets the enabled property.
        ''' </summary>
        Public ReadOnly Property Enabled As ExpressionFormulaProperty(Of Boolean)
            Get
                Return DirectCast(Properties("Enabled"), ExpressionFormulaProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Gets the readonly property.
        ''' </summary>
        Public ReadOnly Property [ReadOnly] As ExpressionFormulaProperty(Of Boolean)
            Get
                ' Defaults to False, but a formula error forces True (see
                ' ForcePropertyExpressionErrorValue).
                Return DirectCast(Properties("ReadOnly"), ExpressionFormulaProperty(Of Boolean))
            End Get
        End Property

        ''' <summary>
        ''' Gets the text foreground color property.
        ''' </summary>
        Public ReadOnly Property ForeColor As ExpressionFormulaProperty(Of Color)
            Get
                Return DirectCast(Properties("ForeColor"), ExpressionFormulaProperty(Of Color))
            End Get
        End Property

        ''' <summary>
        ''' Gets the background color property.
        ''' </summary>
        Public ReadOnly Property BackColor As ExpressionFormulaProperty(Of Color)
            Get
                Return DirectCast(Properties("BackColor"), ExpressionFormulaProperty(Of Color))
            End Get
        End Property

        ''' <summary>
        ''' Gets the text foreground color when the component is edited.
        ''' </summary>
        Public ReadOnly Property EditionForeColor As ExpressionFormulaProperty(Of Color)
            Get
                Return DirectCast(Properties("EditionForeColor"), ExpressionFormulaProperty(Of Color))
            End Get
        End Property

        ''' <summary>
        ''' Gets the background color when the component is edited.
        ''' </summary>
        Public ReadOnly Property EditionBackColor As ExpressionFormulaProperty(Of Color)
            Get
                Return DirectCast(Properties("EditionBackColor"), ExpressionFormulaProperty(Of Color))
            End Get
        End Property

        ''' <summary>
        ''' The onchange function.
        ''' </summary>
        Public ReadOnly Property OnChange As ExpressionFunctionProperty
            Get
                Return DirectCast(Properties("OnChange"), ExpressionFunctionProperty)
            End Get
        End Property

        ''' <summary>
        ''' The three events are raised only from the overridable On methods below.
        ''' </summary>
        Public Event PropertyExpressionChanged As IExpressionPropertyContainer.PropertyExpressionChangedEventHandler Implements IExpressionPropertyContainer.PropertyExpressionChanged
        Public Event PropertyExpressionHandlerChanged As IExpressionPropertyContainer.PropertyExpressionHandlerChangedEventHandler Implements IExpressionPropertyContainer.PropertyExpressionHandlerChanged
        Public Event PropertyExpressionResolveException As IExpressionFormulaPropertyContainer.PropertyExpressionResolveExceptionEventHandler Implements IExpressionFormulaPropertyContainer.PropertyExpressionResolveException

        Public Sub New()
            ' The default node name is handed to GenericLayoutNode, which stores it in Name.
            Me.New("EditorNode")
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Overrides ReadOnly Property ImageName As String
            Get
                ' GenericLayoutNode.GetImage uses this key to fetch the tree icon from the
                ' application images.
                Return "Variable"
            End Get
        End Property

        Protected Overrides ReadOnly Property DisplayName As String
            Get
                ' The tree shows the variable name rather than the node's Name.
                Return VariableName.Value
            End Get
        End Property

        Protected Overrides Sub OnChildInserting(sender As Object, e As CancelPowerListEventArgs(Of IDefaultLayoutTreeNode))
            ' Every insertion is rejected without consulting CanInsertChildNode, so an editor node
            ' can never have children.
            Throw New InvalidTreeNodeException(Of IDefaultLayoutTreeNode)(e.Element, "Not supported child node type.")
        End Sub

        Protected Overrides Sub InitializeProperties()
            ' The base call runs first, so Id and the inherited properties exist before this
            ' node's own properties are added.
            MyBase.InitializeProperties()
            ' Each key here must match the key read by the corresponding getter above.
            AddProperty(New GenericProperty(Of String)(Me, "VariableName"))
            AddProperty(New ExpressionFormulaProperty(Of Boolean)(Me, "Visible", True))
            AddProperty(New ExpressionFormulaProperty(Of Boolean)(Me, "Enabled", True))
            AddProperty(New ExpressionFormulaProperty(Of Boolean)(Me, "ReadOnly", False))
            ' Color.Empty is the default for all four color properties and also their fallback
            ' after a formula error.
            AddProperty(New ExpressionFormulaProperty(Of Color)(Me, "ForeColor", Color.Empty))
            AddProperty(New ExpressionFormulaProperty(Of Color)(Me, "BackColor", Color.Empty))
            AddProperty(New ExpressionFormulaProperty(Of Color)(Me, "EditionForeColor", Color.Empty))
            AddProperty(New ExpressionFormulaProperty(Of Color)(Me, "EditionBackColor", Color.Empty))
            AddProperty(New ExpressionFunctionProperty(Me, "OnChange"))

            ' The attributes are attached after every AddProperty call, because the getters only
            ' work once their entries are registered. All four color properties share the same
            ' pair of instance methods.
            ForeColor.AddAttribute(New PropertyValueConversionAttribute(AddressOf CanConvertPropertyValue, AddressOf ConvertPropertyValue))
            BackColor.AddAttribute(New PropertyValueConversionAttribute(AddressOf CanConvertPropertyValue, AddressOf ConvertPropertyValue))
            EditionForeColor.AddAttribute(New PropertyValueConversionAttribute(AddressOf CanConvertPropertyValue, AddressOf ConvertPropertyValue))
            EditionBackColor.AddAttribute(New PropertyValueConversionAttribute(AddressOf CanConvertPropertyValue, AddressOf ConvertPropertyValue))

            ' Save runs only once every property and conversion attribute is in place.
            Save()
        End Sub

        ''' <summary>
        ''' Returns True only when the property holds a Color, the target type is Color, and the
        ''' value is either a String or a primitive IConvertible. Example: an Integer 5 gives True.
        ''' A Decimal gives False, because Decimal is not a primitive type. A Nothing value matches
        ''' neither TypeOf test, so it gives False.
        ''' </summary>
        Public Function CanConvertPropertyValue(prop As ObjectProperty, value As Object, targetType As Type) As Boolean
            If prop.ValueType Is GetType(Color) Then
                ' Select Case True tests the cases in order and takes the first one that is true.
                Select Case True
                    Case TypeOf value Is String AndAlso targetType Is GetType(Color)
                        Return True
                    Case TypeOf value Is IConvertible AndAlso value.GetType().IsPrimitive AndAlso targetType Is GetType(Color)
                        Return True
                End Select
            End If

            Return False
        End Function

        ''' <summary>
        ''' Uses the same tests as CanConvertPropertyValue. A string is parsed by
        ''' ColorTools.FromString. A primitive is converted to Int32 with the invariant culture and
        ''' read by Color.FromArgb as a packed AARRGGBB value. Example: the Integer -16777216
        ''' (&amp;HFF000000) gives alpha 255 with red, green and blue all 0, which is opaque black.
        ''' A Double of 3.7 is first rounded to 4. An Int64 outside the Int32 range throws
        ''' OverflowException.
        ''' </summary>
        Public Function ConvertPropertyValue(prop As ObjectProperty, value As Object, targetType As Type) As Object
            If prop.ValueType Is GetType(Color) Then
                Select Case True
                    Case TypeOf value Is String AndAlso targetType Is GetType(Color)
                        Return ColorTools.FromString(CStr(value))
                    Case TypeOf value Is IConvertible AndAlso value.GetType().IsPrimitive AndAlso targetType Is GetType(Color)
                        Return Color.FromArgb(DirectCast(value, IConvertible).ToInt32(Globalization.CultureInfo.InvariantCulture))
                End Select
            End If

            ' Any value that matches neither case is returned unchanged.
            Return value
        End Function

        ''' <summary>
        ''' The interface entry points stay protected and delegate to overridable On methods, so
        ''' subclasses can intercept each notification.
        ''' </summary>
        Protected Sub NotifyPropertyExpressionChanged(e As PropertyExpressionChangedEventArgs) Implements IExpressionPropertyContainer.NotifyPropertyExpressionChanged
            OnPropertyExpressionChanged(e)
        End Sub

        Protected Sub NotifyPropertyExpressionHandlerChanged(e As PropertyExpressionHandlerChangedEventArgs) Implements IExpressionPropertyContainer.NotifyPropertyExpressionHandlerChanged
            OnPropertyExpressionHandlerChanged(e)
        End Sub

        Protected Sub NotifyPropertyExpressionResolveException(e As PropertyExpressionResolveExceptionEventArgs) Implements IExpressionFormulaPropertyContainer.NotifyPropertyExpressionResolveException
            OnPropertyExpressionResolveException(e)
        End Sub

        Protected Overridable Sub OnPropertyExpressionChanged(e As PropertyExpressionChangedEventArgs)
            RaiseEvent PropertyExpressionChanged(Me, e)
        End Sub

        Protected Overridable Sub OnPropertyExpressionHandlerChanged(e As PropertyExpressionHandlerChangedEventArgs)
            RaiseEvent PropertyExpressionHandlerChanged(Me, e)
        End Sub

        Protected Overridable Sub OnPropertyExpressionResolveException(e As PropertyExpressionResolveExceptionEventArgs)
            ' The fallback is forced before the event is raised, so handlers already see the
            ' property holding its fallback value.
            ForcePropertyExpressionErrorValue(e.[Property])
            RaiseEvent PropertyExpressionResolveException(Me, e)
        End Sub

        ''' <summary>
        ''' Matches by reference against each property instance. Visible, Enabled and ReadOnly are
        ''' all forced to True. The four colors are forced to Color.Empty. Any other property,
        ''' including OnChange, is left as it is.
        ''' </summary>
        Protected Sub ForcePropertyExpressionErrorValue(prop As IExpressionProperty)
            Select Case True
                Case prop Is Visible
                    Visible.ForceResolvedValue(True)
                Case prop Is Enabled
                    Enabled.ForceResolvedValue(True)
                Case prop Is [ReadOnly]
                    [ReadOnly].ForceResolvedValue(True)
                Case prop Is ForeColor
                    ForeColor.ForceResolvedValue(Color.Empty)
                Case prop Is BackColor
                    BackColor.ForceResolvedValue(Color.Empty)
                Case prop Is EditionBackColor
                    EditionBackColor.ForceResolvedValue(Color.Empty)
                Case prop Is EditionForeColor
                    EditionForeColor.ForceResolvedValue(Color.Empty)
            End Select
        End Sub
    End Class
End Namespace
