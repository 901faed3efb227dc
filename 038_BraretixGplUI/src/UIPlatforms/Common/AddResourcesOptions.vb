' Options dialog that collects a quantity, a start number and a hidden selection flag. All three
' values live in a nested property component, and the dialog's public properties read and write
' that component directly. On Load, editors are generated into pnlEditors from the same component.
' OK closes the dialog only when no editor in that panel reports an error. Callers should set
' MaxStartNumber before StartNumber changes, because only a StartNumber change narrows the allowed
' Quantity range.
Imports System.ComponentModel
Imports Braretix.Network.Win.ObjectTree
Imports Braretix.Network.Win.UIGeneration
Imports Braretix.Shared.Properties

Namespace UIPlatforms.Common

Public Class AddResourcesOptions

#Region "Fields"

    ''' <summary>
    ''' Property-backed component that serves as the data source for the generated editors; each
    ''' value is looked up by the key registered in InitializeProperties.
    ''' </summary>
    Private Class AddParameters
        Inherits Braretix.Shared.Properties.Component

        ''' <summary>
        ''' A plain property rather than a registered one, so it gets no editor and changing it does
        ''' not recompute the Quantity range.
        ''' </summary>
        Public Property MaxStartNumber() As Integer


#Region "Component implementation"

        <DisplayName("Quantity")> _
        <DefaultValue(1)> _
        <Range(1, 100)> _
        Public ReadOnly Property Quantity() As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties.Item("Quantity"), GenericProperty(Of Integer))
            End Get
        End Property

        <DisplayName("Start number")> _
        <DefaultValue(1)> _
        Public ReadOnly Property StartNumber() As GenericProperty(Of Integer)
            Get
                Return DirectCast(Properties.Item("StartNumber"), GenericProperty(Of Integer))
            End Get
        End Property

        <Browsable(False)> _
        <DisplayName("Select objects")> _
        <DefaultValue(False)> _
        Public ReadOnly Property SelectObjects() As GenericProperty(Of Boolean)
            Get
                Return DirectCast(Properties.Item("SelectObjects"), GenericProperty(Of Boolean))
            End Get
        End Property

        Protected Overrides Sub InitializeProperties()
            AddProperty(New GenericProperty(Of Integer)(Me, "Quantity"))
            AddProperty(New GenericProperty(Of Integer)(Me, "StartNumber"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "SelectObjects"))
        End Sub ' InitializeProperties

        Protected Overrides Sub OnPropertyChanged(ByVal e As Braretix.Shared.Properties.PropertyValueChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            ' If MaxStartNumber is below StartNumber, including its default of 0, no new range is
            ' added and the previous Quantity range stays in force.
            If e.Property Is Me.StartNumber AndAlso MaxStartNumber >= Me.StartNumber.Value Then
                ' Caps Quantity at MaxStartNumber - StartNumber + 1 and never above 100. For
                ' example, with Max 50 and Start 10, Min(99, 40) + 1 gives 1..41; with Max 200 and
                ' Start 1, Min(99, 199) + 1 gives 1..100.
                Me.Quantity.AddAttribute(New RangeAttribute(1, Math.Min(99, MaxStartNumber - Me.StartNumber.Value) + 1))
            End If
        End Sub

#End Region
    End Class

    Private m_Parameters As New AddParameters

#End Region

#Region "Properties"

    Public Property QuantityToAdd() As Integer
        Get
            Return m_Parameters.Quantity.Value
        End Get
        Set(ByVal value As Integer)
            m_Parameters.Quantity.Value = value
        End Set
    End Property

    Public Property StartNumber() As Integer
        Get
            Return m_Parameters.StartNumber.Value
        End Get
        Set(ByVal value As Integer)
            m_Parameters.StartNumber.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object; the setter converts with CBool, which throws InvalidCastException for
    ''' values that cannot convert.
    ''' </summary>
    Public Property SelectObjects() As Object
        Get
            Return m_Parameters.SelectObjects.Value
        End Get
        Set(ByVal value As Object)
            m_Parameters.SelectObjects.Value = CBool(value)
        End Set
    End Property

    Public Property MaxStartNumber() As Integer
        Get
            Return m_Parameters.MaxStartNumber
        End Get
        Set(ByVal value As Integer)
            m_Parameters.MaxStartNumber = value
        End Set
    End Property

#End Region

#Region "Constructors & destructors"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "Methods"

    Private Sub AddResourcesOptions_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Dim dynUI As New DynamicUIBuilder()

        dynUI.RootControlBackColor = pnlEditors.BackColor
        ' DirectCast throws if the builder is not a TablePropertyContainerUIBuilder.
        Dim uibuilder = DirectCast(dynUI.PropertyContainerBuilder, TablePropertyContainerUIBuilder)
        uibuilder.EditorsSpacing = 8
        dynUI.BuildUI(Me.pnlEditors, m_Parameters)
        m_Parameters.StartNumber.AddAttribute(New CustomValidatorAttribute(
            Sub(prop As ObjectProperty, value As Integer)
            End Sub))

    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Moving focus to the button takes it off any active editor, and DoEvents lets the queued
        ' focus and validation messages run before the error check reads the panel.
        OK_Button.Focus()
        Application.DoEvents()

        ' While any editor is in error, the dialog stays open with its DialogResult unchanged.
        If Not Network.Win.ObjectBindingHelper.IsChildInError(Me.pnlEditors) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

#End Region

End Class

End Namespace
