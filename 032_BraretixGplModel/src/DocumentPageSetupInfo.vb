' Holds a document's page size, page size option, print zoom option and print zoom value. Each
' setter returns early when the value is unchanged; otherwise it raises PropertyChanged with the
' old and new values. Page sizes pass through the overridable IsPageSizeValid and ValidatePageSize
' checks, so derived classes set the rule. The fields are not serialized automatically;
' GetObjectData and SetObjectData write and read them under fixed keys that must match. Clone
' builds a default instance and overwrites it through CopyFrom.
Imports Braretix.Shared.Serialization
Imports System.ComponentModel
Imports System.Drawing


<Serializable()> _
Public Class DocumentPageSetupInfo
    Inherits SerializableObject
    Implements ICloneable
    Implements INotifyPropertyChanged


    ''' <summary>
    ''' Marked NonSerialized because GetObjectData and SetObjectData handle every field explicitly
    ''' under its property name.
    ''' </summary>
    <NonSerialized()> _
    Private m_PageSize As Size

    <NonSerialized()> _
    Private m_PageSizeOption As PageSizeOptions

    <NonSerialized()> _
    Private m_PrintZoomOption As PrintZoomOptions

    <NonSerialized()> _
    Private m_PrintZoomValue As Integer

    Public Property PageSize() As Size
        Get
            Return Me.m_PageSize
        End Get
        Set(ByVal value As Size)
            Dim oldValue As Size = Me.m_PageSize
            ' An equal size returns before validation, so re-assigning the current size never
            ' throws or raises PropertyChanged.
            If oldValue = value Then Exit Property

            ' Validation runs before the field changes, so a rejected size leaves the old value in
            ' place.
            ValidatePageSize(value)

            Me.m_PageSize = value
            Me.OnPropertyChanged( _
                New PropertyChangedEventArgs(Me, "PageSize", oldValue, Me.m_PageSize))
        End Set
    End Property

    Public Property PageSizeOption() As PageSizeOptions
        Get
            Return Me.m_PageSizeOption
        End Get
        Set(ByVal value As PageSizeOptions)
            Dim oldValue As PageSizeOptions = Me.m_PageSizeOption
            If oldValue = value Then Exit Property

            Me.m_PageSizeOption = value
            Me.OnPropertyChanged( _
                New PropertyChangedEventArgs(Me, "PageSizeOption", oldValue, Me.m_PageSizeOption))
        End Set
    End Property

    Public Property PrintZoomOption() As PrintZoomOptions
        Get
            Return Me.m_PrintZoomOption
        End Get
        Set(ByVal value As PrintZoomOptions)
            Dim oldValue As PrintZoomOptions = Me.m_PrintZoomOption
            If oldValue = value Then Exit Property

            Me.m_PrintZoomOption = value
            Me.OnPropertyChanged( _
                New PropertyChangedEventArgs(Me, "PrintZoomOption", oldValue, Me.m_PrintZoomOption))
        End Set
    End Property

    Public Property PrintZoomValue() As Integer
        Get
            Return Me.m_PrintZoomValue
        End Get
        Set(ByVal value As Integer)
            Dim oldValue As Integer = Me.m_PrintZoomValue
            If oldValue = value Then Exit Property

            Me.m_PrintZoomValue = value
            Me.OnPropertyChanged( _
                New PropertyChangedEventArgs(Me, "PrintZoomValue", oldValue, Me.m_PrintZoomValue))
        End Set
    End Property

    ''' <summary>
    ''' Defaults are 1100 by 850 with a Custom size option, fit-to-one-page zoom and a zoom value of
    ''' 100.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.m_PageSize = New Size(1100, 850)
        Me.m_PageSizeOption = PageSizeOptions.Custom
        Me.m_PrintZoomOption = PrintZoomOptions.FitToOnePage
        Me.m_PrintZoomValue = 100
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Called by every setter and only after the value really changed.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)

        RaiseEvent PropertyChanged(Me, e)

    End Sub

    Protected Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

        info.AddValue("PageSize", Me.m_PageSize)
        ' Enums are stored with their runtime type so SetObjectData can read them back with
        ' GetValue of that same type.
        info.AddValue("PageSizeOption", Me.m_PageSizeOption, Me.m_PageSizeOption.GetType)
        info.AddValue("PrintZoomOption", Me.m_PrintZoomOption, Me.m_PrintZoomOption.GetType)
        info.AddValue("PrintZoomValue", Me.m_PrintZoomValue)

    End Sub

    ''' <summary>
    ''' Assigns the fields directly, so restoring runs no validation and raises no PropertyChanged.
    ''' </summary>
    Protected Overrides Sub SetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo)

        Me.m_PageSize = DirectCast(info.GetValue("PageSize", Me.m_PageSize.GetType), Size)
        Me.m_PageSizeOption = CType(info.GetValue("PageSizeOption", Me.m_PageSizeOption.GetType), PageSizeOptions)
        Me.m_PrintZoomOption = CType(info.GetValue("PrintZoomOption", Me.m_PrintZoomOption.GetType), PrintZoomOptions)
        Me.m_PrintZoomValue = info.GetInt32("PrintZoomValue")

    End Sub

    ''' <summary>
    ''' Unlike the PageSize setter, a size rejected by IsPageSizeValid is ignored without an
    ''' exception, and no PropertyChanged is raised either way.
    ''' </summary>
    Public Sub SetSerializedPageSizeValue(ByVal value As Size)

        If IsPageSizeValid(value) Then
            Me.m_PageSize = value
        End If

    End Sub

    ''' <summary>
    ''' Starts from a new instance holding the constructor defaults, then overwrites each value
    ''' through CopyFrom.
    ''' </summary>
    Public Function Clone() As DocumentPageSetupInfo

        Dim clonedPageSetup As New DocumentPageSetupInfo()
        clonedPageSetup.CopyFrom(Me)

        Return clonedPageSetup

    End Function

    Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone

        Return Clone()

    End Function

    ''' <summary>
    ''' Copies through the public setters, so each differing value raises PropertyChanged on this
    ''' instance and the size goes through ValidatePageSize; if that throws, the later values are
    ''' not copied.
    ''' </summary>
    Public Sub CopyFrom(ByVal fromPageSetup As DocumentPageSetupInfo)

        Me.PageSize = fromPageSetup.PageSize
        Me.PageSizeOption = fromPageSetup.PageSizeOption
        Me.PrintZoomOption = fromPageSetup.PrintZoomOption
        Me.PrintZoomValue = fromPageSetup.PrintZoomValue

    End Sub

    ''' <summary>
    ''' The base rule accepts every size; ValidatePageSize and SetSerializedPageSizeValue both
    ''' depend on this answer.
    ''' </summary>
    Protected Overridable Function IsPageSizeValid(ByVal value As Size) As Boolean

        Return True

    End Function

    ''' <summary>
    ''' Throws ArgumentException with the size text whenever IsPageSizeValid rejects the value.
    ''' </summary>
    Protected Overridable Sub ValidatePageSize(ByVal value As Size)

        If Not IsPageSizeValid(value) Then
            Throw New ArgumentException( _
                String.Format("The page size {0} is not valid.", value.ToString))
        End If

    End Sub

    Public Event PropertyChanged As INotifyPropertyChanged.PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class
