' Stand-in for VisualHint SmartPropertyGrid's property model (PropertyEnumerator, Property,
' PropertyValue, PropertyLook, PropertyFeel, IInPlaceControl and the event arguments): the rows
' the grid shows, read and written through the selected objects' property descriptors.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Namespace VisualHint.SmartPropertyGrid

    ''' <summary>
    ''' Models the grid's rows over the selected objects' property descriptors: a row's value is
    ''' read from the first selected object, and writing or resetting it goes to every selected
    ''' object. SelectionView and GridPropertyDescriptor connect these rows to the Windows Forms
    ''' grid. Each write first goes to the grid's OnPropertyChanging, and a False result skips it.
    ''' Enum, range and overflow failures, including ones wrapped in a TargetInvocationException,
    ''' become ValueValidation results, while any other exception is rethrown. A look registered for
    ''' a property's type supplies its display text, and a registered feel is shown as its drop-down
    ''' editor.
    ''' </summary>
    <Flags>
    Public Enum ValueValidationResults
        Validated = 1
        PreviousValueRestored = 2
        ExceptionByTypeConverter = 4
        ValidatorFailed = 8
        EnumValueIsNotValid = 16
        OutOfRange = 32
        Overflow = 64
    End Enum

    Public Enum ScrollValueOnDoubleClickSource
        FromButton
        FromValue
    End Enum

    Public Class PropertyEnumerator
        Public Sub New(prop As [Property])
            Me.Property = prop
        End Sub

        Public ReadOnly Property [Property] As [Property]
    End Class

    ''' <summary>One row: a property of the selected objects.</summary>
    Public Class [Property]
        Private ReadOnly m_Value As PropertyValue

        Friend Sub New(grid As PropertyGrid, displayName As String, descriptor As PropertyDescriptor, owners As Object())
            Me.ParentGrid = grid
            Me.DisplayName = displayName
            Me.Name = descriptor.Name
            m_Value = New PropertyValue(descriptor, owners)
        End Sub

        Public ReadOnly Property ParentGrid As PropertyGrid
        Public ReadOnly Property DisplayName As String
        Public ReadOnly Property Name As String

        Public ReadOnly Property Value As PropertyValue
            Get
                Return m_Value
            End Get
        End Property
    End Class

    Public Class PropertyValue

        Public Enum DrawValueIn
            Grid
            InPlaceControl
            DropDown
        End Enum

        Public Enum ValueValidationResult
            Validated = 1
            PreviousValueRestored = 2
            ExceptionByTypeConverter = 4
            ValidatorFailed = 8
            EnumValueIsNotValid = 16
            OutOfRange = 32
            Overflow = 64
        End Enum

        Private ReadOnly m_Descriptor As PropertyDescriptor
        Private ReadOnly m_Owners As Object()

        Friend Sub New(descriptor As PropertyDescriptor, owners As Object())
            m_Descriptor = descriptor
            m_Owners = owners
        End Sub

        ''' <summary>The value of the first selected object.</summary>
        Public Function GetValue() As Object
            If m_Owners.Length = 0 Then Return Nothing
            Return m_Descriptor.GetValue(m_Owners(0))
        End Function

        Public Sub SetValue(value As Object)
            For Each owner As Object In m_Owners
                m_Descriptor.SetValue(owner, value)
            Next
        End Sub

        Public Sub ResetToDefaultValue()
            For Each owner As Object In m_Owners
                If m_Descriptor.CanResetValue(owner) Then m_Descriptor.ResetValue(owner)
            Next
        End Sub
    End Class

    ''' <summary>Gives the text a row shows for its value.</summary>
    Public MustInherit Class PropertyLook
        Private m_PropertyEnumerator As PropertyEnumerator

        Public Overridable Sub AttachProperty(propEnum As PropertyEnumerator)
            m_PropertyEnumerator = propEnum
        End Sub

        Public Overridable ReadOnly Property DisplayString As String
            Get
                Dim value As Object = m_PropertyEnumerator?.Property.Value.GetValue()
                Return If(value Is Nothing, String.Empty, value.ToString())
            End Get
        End Property

        Public Overridable Sub OnDraw(graphics As Graphics, valueRect As Rectangle, textColor As Color, propEnum As PropertyEnumerator, drawAnotherString As String, multipleTexts As Boolean, drawValueIn As PropertyValue.DrawValueIn)
            Using brush As New SolidBrush(textColor)
                graphics.DrawString(Me.DisplayString, Control.DefaultFont, brush, valueRect.Location)
            End Using
        End Sub
    End Class

    ''' <summary>Gives the control a row is edited with.</summary>
    Public MustInherit Class PropertyFeel
        Public Sub New(grid As PropertyGrid)
            Me.Grid = grid
        End Sub

        Public ReadOnly Property Grid As PropertyGrid

        Public MustOverride Function ShowControl(valueRect As Rectangle, propEnum As PropertyEnumerator) As Control

        Public Overridable Sub MoveControl(valueRect As Rectangle, propEnum As PropertyEnumerator)
        End Sub
    End Class

    Public Interface IInPlaceControl
        Property OwnerPropertyEnumerator As PropertyEnumerator
        Property RealtimeChange As Boolean
        ReadOnly Property TextBox As TextBox
        Sub OnF4()
        Sub RepositionChildren()
        Function CommitChanges(final As Boolean) As PropertyValue.ValueValidationResult
        Function GetDropDownContainer() As Control
        Function GoToNextPropertyOnTab(forward As Boolean) As Boolean
        Function OnParentKeyDown(e As KeyEventArgs) As Boolean
        Function ScrollValueOnDoubleClick(forward As Boolean, source As ScrollValueOnDoubleClickSource) As Boolean
    End Interface

    ''' <summary>The grid's own drop-down list editor; the stand-in edits lists through the Windows Forms grid.</summary>
    Public Class PropInPlaceList
        Inherits ComboBox
    End Class

#Region "Event arguments"

    Public Class PropertyEventArgs
        Inherits EventArgs
        Public Sub New(propEnum As PropertyEnumerator)
            Me.PropertyEnum = propEnum
        End Sub
        Public ReadOnly Property PropertyEnum As PropertyEnumerator
    End Class

    Public Class PropertySelectedEventArgs
        Inherits PropertyEventArgs
        Public Sub New(propEnum As PropertyEnumerator)
            MyBase.New(propEnum)
        End Sub
    End Class

    Public Class PropertyChangingEventArgs
        Inherits PropertyEventArgs
        Public Sub New(propEnum As PropertyEnumerator, newValue As Object)
            MyBase.New(propEnum)
            Me.NewValue = newValue
        End Sub
        Public ReadOnly Property NewValue As Object
        Public Property Cancel As Boolean
    End Class

    Public Class ValueValidationEventArgs
        Inherits PropertyEventArgs
        Public Sub New(propEnum As PropertyEnumerator, result As PropertyValue.ValueValidationResult, exception As Exception)
            MyBase.New(propEnum)
            Me.ValueValidationResult = result
            Me.Exception = exception
        End Sub
        Public ReadOnly Property ValueValidationResult As PropertyValue.ValueValidationResult
        Public ReadOnly Property Exception As Exception
    End Class

    Public Class SPGMouseEventArgs
        Inherits EventArgs
        Public Sub New(propEnum As PropertyEnumerator)
            Me.PropertyEnumerator = propEnum
        End Sub
        Public ReadOnly Property PropertyEnumerator As PropertyEnumerator
    End Class

#End Region

#Region "Windows Forms grid glue"

    ''' <summary>What the Windows Forms grid is given for a selected object: its properties, wrapped.</summary>
    Friend Class SelectionView
        Inherits CustomTypeDescriptor

        Private ReadOnly m_Grid As PropertyGrid
        Private ReadOnly m_Object As Object

        Public Sub New(grid As PropertyGrid, obj As Object)
            MyBase.New(TypeDescriptor.GetProvider(obj).GetTypeDescriptor(obj))
            m_Grid = grid
            m_Object = obj
        End Sub

        Public Overrides Function GetProperties() As PropertyDescriptorCollection
            Return Me.Wrap(MyBase.GetProperties())
        End Function

        Public Overrides Function GetProperties(attributes() As Attribute) As PropertyDescriptorCollection
            Return Me.Wrap(MyBase.GetProperties(attributes))
        End Function

        Private Function Wrap(properties As PropertyDescriptorCollection) As PropertyDescriptorCollection
            Return New PropertyDescriptorCollection(properties.Cast(Of PropertyDescriptor).Select(Function(p) CType(New GridPropertyDescriptor(m_Grid, p, m_Object), PropertyDescriptor)).ToArray())
        End Function

        Public Overrides Function GetPropertyOwner(pd As PropertyDescriptor) As Object
            Return m_Object
        End Function
    End Class

    ''' <summary>
    ''' A property as the grid edits it: raises PropertyChanging before a write (which may cancel
    ''' it) and ValueValidation when the write is refused; uses the registered look for its text and
    ''' the registered feel as its drop-down editor.
    ''' </summary>
    Friend Class GridPropertyDescriptor
        Inherits PropertyDescriptor

        Private ReadOnly m_Grid As PropertyGrid
        Private ReadOnly m_Inner As PropertyDescriptor
        Private ReadOnly m_Owner As Object

        Public Sub New(grid As PropertyGrid, inner As PropertyDescriptor, owner As Object)
            MyBase.New(inner)
            m_Grid = grid
            m_Inner = inner
            m_Owner = owner
        End Sub

        Private Function MakeProperty() As [Property]
            Return New [Property](m_Grid, Me.DisplayName, m_Inner, m_Grid.SelectedObjects)
        End Function

        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return m_Inner.ComponentType
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return m_Inner.IsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return m_Inner.PropertyType
            End Get
        End Property

        Public Overrides Function CanResetValue(component As Object) As Boolean
            Return m_Inner.CanResetValue(component)
        End Function

        Public Overrides Sub ResetValue(component As Object)
            m_Inner.ResetValue(component)
        End Sub

        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            Return m_Inner.ShouldSerializeValue(component)
        End Function

        Public Overrides Function GetValue(component As Object) As Object
            Return m_Inner.GetValue(component)
        End Function

        Public Overrides Sub SetValue(component As Object, value As Object)
            Dim prop As [Property] = Me.MakeProperty()
            If Not m_Grid.OnPropertyChanging(prop, value) Then Return
            Try
                m_Inner.SetValue(component, value)
            Catch ex As Exception
                Dim inner As Exception = If(TypeOf ex Is Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
                Dim result As PropertyValue.ValueValidationResult
                If TypeOf inner Is InvalidEnumArgumentException Then
                    result = PropertyValue.ValueValidationResult.EnumValueIsNotValid
                ElseIf TypeOf inner Is ArgumentOutOfRangeException Then
                    result = PropertyValue.ValueValidationResult.OutOfRange
                ElseIf TypeOf inner Is OverflowException Then
                    result = PropertyValue.ValueValidationResult.Overflow
                Else
                    Throw
                End If
                m_Grid.OnValueValidation(prop, result, inner)
            End Try
        End Sub

        Public Overrides ReadOnly Property Converter As TypeConverter
            Get
                Dim look As PropertyLook = m_Grid.CreateLook(m_Inner.PropertyType)
                If look Is Nothing Then Return m_Inner.Converter
                look.AttachProperty(New PropertyEnumerator(Me.MakeProperty()))
                Return New LookConverter(look, m_Inner.Converter)
            End Get
        End Property

        Public Overrides Function GetEditor(editorBaseType As Type) As Object
            Dim feel As PropertyFeel = m_Grid.GetFeel(m_Inner.PropertyType)
            If feel Is Nothing OrElse editorBaseType IsNot GetType(UITypeEditor) Then Return m_Inner.GetEditor(editorBaseType)
            Return New FeelEditor(feel, Me)
        End Function

        Private Class LookConverter
            Inherits TypeConverter

            Private ReadOnly m_Look As PropertyLook
            Private ReadOnly m_Inner As TypeConverter

            Public Sub New(look As PropertyLook, inner As TypeConverter)
                m_Look = look
                m_Inner = inner
            End Sub

            Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object, destinationType As Type) As Object
                If destinationType Is GetType(String) Then
                    Dim text As String = m_Look.DisplayString
                    If Not String.IsNullOrEmpty(text) Then Return text
                End If
                Return m_Inner.ConvertTo(context, culture, value, destinationType)
            End Function
        End Class

        Private Class FeelEditor
            Inherits UITypeEditor

            Private ReadOnly m_Feel As PropertyFeel
            Private ReadOnly m_Descriptor As GridPropertyDescriptor

            Public Sub New(feel As PropertyFeel, descriptor As GridPropertyDescriptor)
                m_Feel = feel
                m_Descriptor = descriptor
            End Sub

            Public Overrides Function GetEditStyle(context As ITypeDescriptorContext) As UITypeEditorEditStyle
                Return UITypeEditorEditStyle.DropDown
            End Function

            Public Overrides Function EditValue(context As ITypeDescriptorContext, provider As IServiceProvider, value As Object) As Object
                Dim service As IWindowsFormsEditorService = TryCast(provider?.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
                If service Is Nothing Then Return value
                Dim width As Integer = Math.Max(200, m_Feel.Grid.InternalGrid.Width \ 2)
                Dim control As Control = m_Feel.ShowControl(New Rectangle(0, 0, width, 24), New PropertyEnumerator(m_Descriptor.MakeProperty()))
                service.DropDownControl(control)
                Dim inPlace As IInPlaceControl = TryCast(control, IInPlaceControl)
                If inPlace IsNot Nothing Then inPlace.CommitChanges(True)
                Return value
            End Function
        End Class
    End Class

#End Region

End Namespace
