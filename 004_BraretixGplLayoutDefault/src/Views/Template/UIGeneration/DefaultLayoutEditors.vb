' Chooses and configures property editors for a layout template's UI, and adds two small support
' types. CreatePropertyEditor picks an editor by inspecting the property. Managed lists and
' grouped properties get container editors that call back into this creator.
' DefaultLayoutEditorInfo values are resolved through the template's VariableManager to the
' variable they name, and the editor is then picked from that variable's value type. Subscribers
' to EditorCreating may replace or cancel the editor before it is named, bound and announced
' through EditorCreated.
Imports Braretix.Gpl.Model.Configuration.Variables
Imports Braretix.Network.Win
Imports Braretix.Shared
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Layout.[Default].Views.Template.Editors

Namespace Views.Template.UIGeneration
    ''' <summary>
    ''' Used to define property editors for specific properties of the DefaultLayoutEditorInfo object (used as value for
    ''' every property with UiLayout attribute).
    ''' </summary>
    Public Class DefaultLayoutPropertyEditorCreator
        Implements IProperyEditorCreator

        Private m_LayoutTemplate As DefaultLayoutTemplate

        Public ReadOnly Property LayoutTemplate As DefaultLayoutTemplate
            Get
                Return m_LayoutTemplate
            End Get
        End Property

        Public Sub New(layoutTemplate As DefaultLayoutTemplate)
            m_LayoutTemplate = layoutTemplate
        End Sub

        Public Function CreatePropertyEditor(prop As ObjectProperty) As PropertyEditor Implements IProperyEditorCreator.CreatePropertyEditor
            Dim editor As PropertyEditor = Nothing
            ' boundProp starts as prop but is replaced by the variable's value for
            ' DefaultLayoutEditorInfo properties, so the editor edits the variable while prop
            ' still supplies the name and layout setup.
            Dim boundProp As ObjectProperty = prop

            ' Select Case True takes the first matching case, so a list carrying both attributes
            ' gets a collection editor. If nothing matches, editor stays Nothing, but
            ' EditorCreating is still raised and a handler may supply one.
            Select Case True
                Case TypeOf boundProp.Value Is System.Collections.IList AndAlso DirectCast(boundProp, ObjectMember).HasAttribute(Of ManageableCollectionAttribute)(True, True)
                    editor = New CollectionPropertyEditor With {.PropertyEditorCreator = Me}
                Case DirectCast(boundProp, ObjectMember).HasAttribute(Of GroupPropertiesAttribute)(True, True)
                    editor = New CompositePropertyEditor With {.PropertyEditorCreator = Me}
                Case boundProp.ValueType Is GetType(DefaultLayoutEditorInfo)
                    ' Looks up the variable by the name stored in the editor info's model object.
                    Dim variable = LayoutTemplate.VariableManager.GetVariable(DirectCast(boundProp.Value, DefaultLayoutEditorInfo).ModelObject.VariableName.Value)
                    If (variable IsNot Nothing) Then
                        boundProp = variable.Value
                        Select Case True
                            ' Object-typed values are judged by their runtime value, so a variable
                            ' declared as Object holding "abc" gets a text editor and one holding
                            ' True gets a boolean editor.
                            Case boundProp.ValueType Is GetType(String) OrElse (boundProp.ValueType Is GetType(Object) AndAlso TypeOf boundProp.Value Is String)
                                editor = New Editors.DefaultLayoutTextPropertyEditor() With {.AllowEmptyString = True}
                            Case boundProp.ValueType Is GetType(Boolean) OrElse (boundProp.ValueType Is GetType(Object) AndAlso TypeOf boundProp.Value Is Boolean)
                                editor = New Editors.DefaultLayoutBooleanPropertyEditor()
                            Case boundProp.ValueType.IsEnum OrElse DirectCast(boundProp, ObjectMember).HasAttribute(Of CustomEnumProviderAttribute)
                                editor = New Editors.DefaultLayoutEnumPropertyEditor()
                            ' Only convertible values whose string form parses as a Double get a
                            ' numeric editor; for example, the Integer 5 becomes "5" and parses.
                            ' Other types fall to Case Else and leave editor as Nothing.
                            Case TypeOf boundProp.Value Is IConvertible AndAlso Double.TryParse(CStr(boundProp.Value), Nothing)
                                editor = New Editors.DefaultLayoutNumericPropertyEditor()
                            Case Else
                                'not handled...
                        End Select
                    Else
                        ' When no variable is found, an unknown-variable editor is bound to a
                        ' placeholder string property named "dummy" so that it still has a
                        ' property to bind to.
                        editor = New Editors.DefaultLayoutUnknownPropertyEditor()
                        boundProp = New GenericProperty(Of String)(Nothing, "dummy")
                    End If
            End Select

            Dim args As New EditorCreatingEventArgs(prop, editor)

            RaiseEvent EditorCreating(Me, args)

            ' A cancelled event or a missing editor returns Nothing, and EditorCreated is not
            ' raised in that case.
            If (Not args.Cancel) AndAlso args.Editor IsNot Nothing Then
                ' The test uses prop rather than boundProp because boundProp may have been swapped
                ' for the variable's value, and the layout setup needs the original editor info's
                ' model object.
                If TypeOf args.Editor Is IDefaultLayoutPropertyEditor AndAlso prop.ValueType Is GetType(DefaultLayoutEditorInfo) Then
                    DirectCast(args.Editor, IDefaultLayoutPropertyEditor).SetupLayout(Me.LayoutTemplate, DirectCast(prop.Value, DefaultLayoutEditorInfo).ModelObject)
                End If

                ' The cast requires every returned editor to be a Control; the control takes the
                ' original property's name, not the variable's.
                DirectCast(args.Editor, Control).Name = prop.Name
                args.Editor.InheritObject = False
                args.Editor.BoundProperty = boundProp

                RaiseEvent EditorCreated(Me, New EditorCreatedEventArgs(prop, args.Editor))

                Return args.Editor
            Else
                Return Nothing
            End If
        End Function

        Public Event EditorCreated(sender As Object, e As EditorCreatedEventArgs) Implements IProperyEditorCreator.EditorCreated
        Public Event EditorCreating(sender As Object, e As EditorCreatingEventArgs) Implements IProperyEditorCreator.EditorCreating
    End Class

    ''' <summary>
    ''' Copy of the values of a System.Windows.Forms.MouseEventArgs as cancelable event arguments
    ''' </summary>
    Public Class DefaultLayoutCancelableMouseEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private m_Button As MouseButtons
        Private m_Clicks As Integer
        Private m_Delta As Integer
        Private m_Location As Drawing.Size
        Private m_X As Integer
        Private m_Y As Integer

        Public ReadOnly Property Button As MouseButtons
            Get
                Return m_Button
            End Get
        End Property
        Public ReadOnly Property Clicks As Integer
            Get
                Return m_Clicks
            End Get
        End Property
        Public ReadOnly Property Delta As Integer
            Get
                Return m_Delta
            End Get
        End Property
        Public ReadOnly Property Location As Drawing.Size
            Get
                Return m_Location
            End Get
        End Property
        Public ReadOnly Property X As Integer
            Get
                Return m_X
            End Get
        End Property
        Public ReadOnly Property Y As Integer
            Get
                Return m_Y
            End Get
        End Property

        Public Sub New(e As System.Windows.Forms.MouseEventArgs)
            m_Button = e.Button
            m_Clicks = e.Clicks
            m_Delta = e.Delta
            ' The Point location is converted to a Size, so its Width and Height carry X and Y.
            m_Location = CType(e.Location, Drawing.Size)
            m_X = e.X
            m_Y = e.Y
        End Sub
    End Class

    <System.ComponentModel.DisplayName("")>
    Public Class DefaultLayoutEditorCollectionElement
        Inherits Component

        ''' <summary>
        ''' Hides the inherited Name from browsing; the getter only returns the base value.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property Name As Properties.GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <ReadOnlyProperty(True)>
        Public ReadOnly Property EditorInfo As GenericProperty(Of DefaultLayoutEditorInfo)
            Get
                ' Reads the property that the constructor registers under the same key, so the two
                ' key strings must match.
                Return Properties("EditorInfo")
            End Get
        End Property

        ''' <summary>
        ''' The template showing the element's editor; hidden from property grids.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Property TemplateLayout As DefaultLayoutTemplate

        Public Sub New(info As DefaultLayoutEditorInfo)
            MyBase.AddProperty(New GenericProperty(Of DefaultLayoutEditorInfo)(Me, "EditorInfo", info))
        End Sub

    End Class

End Namespace
