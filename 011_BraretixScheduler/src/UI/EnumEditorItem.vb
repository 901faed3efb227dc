' Models one editable member of a custom enumeration: its name, display name, numeric value,
' index, default flag and display mode. Every property setter except Message hands the current and
' new values to OnPropertyChanging, which asks Tool.RunTime.OnPropertyChanging whether a change
' happened. On True, OnPrpertyChanged forwards the property name and this item to the owning
' EnumEditorList, whose group handlers can then act on the other items. EnumName is not kept per
' item but read from and written to the owner. ToString chooses the shown text from DisplayMode.
Imports System.ComponentModel
Imports Braretix.Scheduler.Model.Domains
Imports Braretix.Scheduler.UI.Enums

Namespace UI
Public Class EnumEditorItem
 
#Region "Private Fields"

  Private m_Owner As EnumEditorList = Nothing
  Private m_Name As String = String.Empty
  Private m_DisplayName As String = String.Empty
  Private m_NumericValue As Integer = 0
  Private m_Default As Boolean = False
  Private m_DisplayMode As EnumDisplayMode = EnumDisplayMode.DisplayName
  Private m_Tag As Object = Nothing
  Private m_EnumName As String = "Custom Enum"
  Private m_Type As String = "Signed Integer"
  Private Shared m_Count As Integer = 0
  Private m_Index As Integer = 0
  Private m_Message As String

#End Region

#Region "Constructor"

  ''' <summary>
  ''' Leaves Name empty and Index 0, so when the item is inserted into an EnumEditorList its
  ''' Inserted handler gives it a free index and a generated name.
  ''' </summary>
  Public Sub New()
  End Sub
  Public Sub New(ByVal index As Integer)
    Me.Index = index
  End Sub

  ''' <summary>
  ''' NumericValue is taken from index and Default stays False. For example, New(2, "Low", "Low
  ''' priority") gives Index 2 and NumericValue 2.
  ''' </summary>
  Public Sub New(ByVal index As Integer, ByVal name As String, ByVal displayName As String)
    Me.New(index, name, index, displayName)
  End Sub

  Public Sub New(ByVal index As Integer, ByVal name As String, ByVal numericValue As Integer, ByVal displayName As String)
    Me.New(index, name, numericValue, displayName, False)
  End Sub

  ''' <summary>
  ''' Owner is still Nothing here, so these assignments go through OnPropertyChanging but reach no
  ''' list handler.
  ''' </summary>
  Public Sub New(ByVal index As Integer, ByVal name As String, ByVal numericValue As Integer, ByVal displayName As String, ByVal isDefault As Boolean)
    Me.Index = index
    Me.NumericValue = numericValue
    Me.DisplayName = displayName
    Me.Default = isDefault
    Me.Name = name

  End Sub
#End Region

#Region "Properties"
  <Browsable(False)>
  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
  Public Property Type As String
    Get
      Return m_Type
    End Get
    Set(ByVal value As String)
      ' The setter assigns nothing itself. It passes the current field value, the new value and
      ' the property name to OnPropertyChanging, and the other routed setters follow the same
      ' pattern.
      OnPropertyChanging(m_Type, value, NameOf(Type))
    End Set
  End Property

  ''' <summary>
  ''' ShouldSerializeType and ResetType follow the designer's ShouldSerializeX/ResetX naming
  ''' convention, which the designer finds by name for the Type property.
  ''' </summary>
  Public Function ShouldSerializeType() As Boolean
    Return Not Type.Equals(EditorType.Integer)
  End Function
  Public Sub ResetType()
    Type = EditorType.Integer
  End Sub
  <Browsable(False)>
  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
  Public Property Tag As Object
    Get
      Return m_Tag
    End Get
    Set(ByVal value As Object)
      OnPropertyChanging(m_Tag, value, NameOf(Tag))
    End Set
  End Property

  <Browsable(False)>
  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
  Public Property [Default] As Boolean
    Get
      Return m_Default
    End Get
    Set(ByVal value As Boolean)
      OnPropertyChanging(m_Default, value, NameOf([Default]))
    End Set
  End Property

  <Category("Misc")>
  <Description("The name of an item in the enumeration")>
  <DefaultValue("")>
  Public Property Name As String
    Get
      Return m_Name
    End Get
    Set(ByVal value As String)
      OnPropertyChanging(m_Name, value, NameOf(Name))
    End Set
  End Property
  <Browsable(False)>
  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
  Public Property DisplayName As String
    Get
      Return m_DisplayName
    End Get
    Set(ByVal value As String)
      OnPropertyChanging(m_DisplayName, value, NameOf(DisplayName))
    End Set
  End Property

  <Category("Misc")>
  <Description("The numeric value used for saving the list.")>
  <DefaultValue(0)>
  Public Property NumericValue As Integer
    Get
      Return m_NumericValue
    End Get
    Set(ByVal value As Integer)
      OnPropertyChanging(m_NumericValue, value, NameOf(NumericValue))
    End Set
  End Property

  <Browsable(False)>
  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
  Public Property DisplayMode As EnumDisplayMode
    Get
      Return m_DisplayMode
    End Get
    Set(ByVal value As EnumDisplayMode)
      OnPropertyChanging(m_DisplayMode, value, NameOf(DisplayMode))
    End Set
  End Property

  ''' <summary>
  ''' DisplayMode is written by the serializer only when it differs from DisplayName.
  ''' ResetDisplayMode restores that value.
  ''' </summary>
  Public Function ShouldSerializeDisplayMode() As Boolean
    Return Not DisplayMode.Equals(EnumDisplayMode.DisplayName)
  End Function
  Public Sub ResetDisplayMode()
    DisplayMode = EnumDisplayMode.DisplayName
  End Sub

  <Browsable(False)>
  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
  Public Property Owner As EnumEditorList
    Get
      Return m_Owner
    End Get
    Friend Set(ByVal Value As EnumEditorList)
      ' Friend, so only code in this assembly can set the owner. EnumEditorList does this when an
      ' item is inserted.
      OnPropertyChanging(m_Owner, Value, NameOf(Owner))
    End Set
  End Property
  <Category("Group")>
  <Description("The name of the custom enumearion")>
  <DefaultValue("Custom Enum")>
  <DisplayName("Enum Name")>
  Public Property EnumName As String
    Get
      ' With no owner, the getter returns an empty string and the setter discards the value. Items
      ' in the same list all read and write the list's single EnumName.
      Return If(Owner Is Nothing, String.Empty, Owner.EnumName)
    End Get

    Set(ByVal Value As String)
      If Owner IsNot Nothing Then
        Owner.EnumName = Value
      End If
    End Set
  End Property

  <Link(NameOf(Index))>
  <Browsable(False)>
  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
  Public Property Index As Integer
    Get
      Return m_Index
    End Get
    Set(ByVal value As Integer)
      OnPropertyChanging(m_Index, value, NameOf(Index))
    End Set
  End Property
  <Browsable(False)>
  <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
  Public Property Message() As String
    Get
      Return m_Message
    End Get
    Set(ByVal Value As String)
      ' Stored directly, without OnPropertyChanging, so changing Message never notifies the owner.
      m_Message = Value

    End Set
  End Property
#End Region

#Region "Protected Methods"
  ''' <summary>
  ''' Without an owner the change is not reported anywhere. With one, the list decides which
  ''' registered group handlers the property name concerns.
  ''' </summary>
  Protected Overridable Sub OnPrpertyChanged(ByVal propertyname As String)
    If Owner IsNot Nothing AndAlso TypeOf Owner Is EnumEditorList Then
      CType(Owner, EnumEditorList).OnPropertyChanged(propertyname, Me)
    End If
  End Sub
  ''' <summary>
  ''' Returns True and notifies the owner only when the RunTime helper reports the change. Otherwise
  ''' nothing is forwarded.
  ''' </summary>
  Protected Overridable Function OnPropertyChanging(ByVal reference As Object, ByVal value As Object, ByVal name As String) As Boolean
    If Braretix.Scheduler.Tool.RunTime.OnPropertyChanging(Of EnumEditorItem)(Me, reference, value, name) Then
      OnPrpertyChanged(name)
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' Example: Name "Low", DisplayName "Low priority", NumericValue 5 gives "Low" in Name mode, "5"
  ''' in Index mode, and "Low priority" in DisplayName or any other mode. Index mode shows
  ''' NumericValue, not Index.
  ''' </summary>
  Public Overrides Function ToString() As String
    Select Case DisplayMode
      Case EnumDisplayMode.Name
        Return Name
      Case EnumDisplayMode.Index
        Return CStr(NumericValue)
      Case Else
        Return DisplayName
    End Select
  End Function
#End Region

  ''' <summary>
  ''' m_Count is Shared, so this value applies to every EnumEditorItem at once.
  ''' </summary>
  Public Shared Sub ResetCount(ByVal value As Integer)
    m_Count = value
  End Sub
End Class
End Namespace
