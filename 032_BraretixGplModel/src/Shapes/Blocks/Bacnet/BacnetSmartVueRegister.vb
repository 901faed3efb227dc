' Defines a diagram block that reads one named register value from a ComSensor module, plus the
' type converter that lists the register names a user may choose. The Register property is edited
' through BacnetSmartVueRegisterConverter, which gathers visible, named registers from the
' SmartVueResource scene manager and returns them sorted. Setting Register renames the block. The
' display name reads the same scene manager to tell shared registers from module registers. A
' hidden boolean Update output sits next to the value output.
Imports System.ComponentModel
Imports Braretix.Gpl.Info
Imports Braretix.Gpl.Model.Blocks
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Bacnet
Imports Braretix.Gpl.Model.Properties
Imports Braretix.Gpl.Model.Shapes.TypeConverters

Namespace Shapes.Blocks.Bacnet

  <Serializable()>
  <SinglePlatformRequirement("Bacnet"), SinglePlatformRequirement("ComSensor"), ContextualHelp(914)>
  Public Class BacnetSmartVueRegister
    Inherits CollapsibleBlock
    Implements ILimitedResource

#Region "Public members"

    Public Overrides ReadOnly Property ProgrammaticName As String
      Get
        If Me.Project Is Nothing Then
          Return "ComSensor Value"
        End If
        ' Looks up SmartVueResource index 0 and asks its scene manager for the selected register.
        ' Only a register in the SharedRegisters section gives the "Global" name.
        If Me.Project.ResourceManager IsNot Nothing Then
          Dim sphereRes As SmartVueResource = DirectCast(Me.Project.ResourceManager.GetResourceInfo(GetType(SmartVueResource), 0, True), SmartVueResource)
          If sphereRes IsNot Nothing Then
            Dim reg As Braretix.Gpl.Model.Configuration.Common.SmartVueRegister = sphereRes.SceneManager.GetRegister(Me.Register)
            If reg IsNot Nothing AndAlso reg.Section = Braretix.Gpl.Model.Configuration.Common.SmartVueRegisterSection.SharedRegisters Then
              Return "Global ComSensor Value"
            End If
          End If

        End If
        ' The module number is 1-based: Index 2 gives "ComSensor 3 Value".
        Return String.Format("ComSensor {0} Value", Me.Index + 1)
      End Get
    End Property

    Protected Overrides Function InternalGetImage() As System.Drawing.Image
      Return GetBlockImage("SmartSensorInput")
    End Function

    Public Overrides ReadOnly Property Category As BlockCategory
      Get
        Return BlockCategory.SmartSensor
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property IndexProperty As LimitedResourceProperty Implements ILimitedResource.IndexProperty
      Get
        Return CType(Properties("ModuleIndex"), LimitedResourceProperty)
      End Get
    End Property

    <Browsable(False)>
    Public Property Index As Integer Implements ILimitedResource.Index
      Get
        Return CInt(IndexProperty.Value)
      End Get
      Set(value As Integer)
        IndexProperty.Value = value
      End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property ResourceType As Type Implements ILimitedResource.ResourceType
      Get
        Return GetType(BacnetSmartVueModuleResource)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property RegisterProperty As StringProperty
      Get
        Return CType(Properties("Register"), StringProperty)
      End Get
    End Property

    <Description("The name of the value to use."),
     DisplayName("Value"),
     DCCategory("General_CategoryAttribute_Design"),
    DefaultValue(""),
    TypeConverter(GetType(BacnetSmartVueRegisterConverter)),
    CompilationTrigger(),
    RefreshProperties(System.ComponentModel.RefreshProperties.All)>
    Public Property Register As String
      Get
        Return CType(RegisterProperty.Value, String)
      End Get
      Set(value As String)
        RegisterProperty.Value = value
      End Set
    End Property


    <Browsable(False)>
    Public ReadOnly Property InputInput() As InputPort
      Get
        Return CType(InputPorts("Input"), InputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property OutOutput() As OutputPort
      Get
        Return CType(OutputPorts("Output"), OutputPort)
      End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property UpdateOutput() As OutputPort
      Get
        Return CType(OutputPorts("Update"), OutputPort)
      End Get
    End Property

#End Region

#Region "Construction"
    ''' <summary>
    ''' The Update output's boolean format is set here rather than in CreatePorts, so the
    ''' deserialization constructor does not reassign it.
    ''' </summary>
    Public Sub New()
      Width = 132
      CreatePorts()
      Index = 0
      UpdateOutput.Format = New BooleanFormat()
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
      CreatePorts()
    End Sub

#End Region
#Region "Public methods"

    Protected Overrides Sub CreateProperties()
      Properties.Add(New LimitedResourceProperty("ModuleIndex", GetType(BacnetSmartVueModuleResource)))
      ' As in the condition block, the module index is kept as a plain value with resource
      ' management switched off.
      IndexProperty.DisableResourceManagement = True
      Properties.Add(New StringProperty("Register", String.Empty))

    End Sub

    Private Sub CreatePorts()
      InputPorts.Add(New InputPort(Me, "Input", PortType.Numeric, False, 1))

      OutputPorts.Add(New OutputPort(Me, "Output", PortType.Numeric, False))
      OutputPorts.Add(New OutputPort(Me, "Update", PortType.Numeric, False))
      ' Update is hidden by default; only Output is visible at creation.
      UpdateOutput.Visible = False
    End Sub


    Public Overrides Function Clone() As Braretix.Gpl.Model.Shapes.Shape
      Dim valVue As New BacnetSmartVueRegister()
      CopyShapeProperties(valVue)
      Return valVue
    End Function

    Protected Overrides Sub OnPropertyChanged(prop As ShapeProperty, oldValue As Object, newValue As Object)
      MyBase.OnPropertyChanged(prop, oldValue, newValue)

      ' An empty register leaves the block's current name unchanged.
      If prop Is RegisterProperty AndAlso Not String.IsNullOrEmpty(Register) Then
        Name = Register
      End If
    End Sub


#End Region
  End Class


  ''' <summary>
  ''' Supplies the drop-down list for Register: the standard values come from GetRegisterNames for
  ''' the shape being edited.
  ''' </summary>
  Public Class BacnetSmartVueRegisterConverter
    Inherits TypeConverter

    Public Sub New()
    End Sub

    Public Overrides Function GetStandardValuesSupported(ByVal context As ITypeDescriptorContext) As Boolean
      Return True
    End Function

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
      Dim blk As Shape
      'Note that the conversion of first parameter context.Instance to an array is because the
      'Context.instance may be a shape object or a shape object array. In at least one case
      'it has been seen to be an array with a single shape in it.
      If TypeOf context.Instance Is Array Then
        blk = DirectCast(CType(context.Instance, Array).GetValue(0), Shape)
      Else
        blk = CType(context.Instance, Shape)
      End If

      ' When several shapes are selected, only the first one's project decides the list.
      Return New StandardValuesCollection(GetRegisterNames(blk))
    End Function

    Public Shared Function GetRegisterNames(ByVal objectToEdit As Shape) As System.Collections.Generic.List(Of String)
      Dim result As New List(Of String)


      ' With no project, or without a SmartVueResource or scene manager, the list comes back
      ' empty.
      If objectToEdit.Project IsNot Nothing Then
        Dim sphereRes As SmartVueResource = CType(objectToEdit.Project.ResourceManager.GetResourceInfo(GetType(SmartVueResource), 0, True), SmartVueResource)
        If sphereRes IsNot Nothing AndAlso sphereRes.SceneManager IsNot Nothing Then
          For Each reg As Braretix.Gpl.Model.Configuration.Common.SmartVueRegister In sphereRes.SceneManager.GetAllRegisters
            ' Registers hidden from the user and registers without a name are left out; duplicate
            ' names are kept.
            If reg.IsVisibleToUser AndAlso Not String.IsNullOrEmpty(reg.Name.Value) Then
              result.Add(reg.Name.Value)
            End If
          Next
          ' Sorting uses the default string comparer, so the order follows the current culture.
          result.Sort()
        End If
      End If

      Return result
    End Function

    ''' <summary>
    ''' Strings pass through unchanged in both directions; any other type falls back to the base
    ''' TypeConverter.
    ''' </summary>
    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
      If sourceType Is GetType(String) Then
        Return True
      Else
        Return MyBase.CanConvertFrom(context, sourceType)
      End If
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
      If TypeOf value Is String Then
        Return CType(value, String)
      Else
        Return MyBase.ConvertFrom(context, culture, value)
      End If
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
      If destinationType Is GetType(String) Then
        Return CType(value, String)
      Else
        Return MyBase.ConvertTo(context, culture, value, destinationType)
      End If
    End Function

    ''' <summary>
    ''' Exclusive standard values make the property grid show a fixed drop-down, so typed values
    ''' outside the list cannot be entered there.
    ''' </summary>
    Public Overrides Function GetStandardValuesExclusive(ByVal context As ITypeDescriptorContext) As Boolean
      Return True
    End Function

  End Class


End Namespace
