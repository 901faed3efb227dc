' Presents an input network variable resource: its mode, plus its default value. The default is
' shown either as a structure node or as a single number with optional units and range.
' InitializeViewProperties builds these after the base class and before the LonWorks properties.
' When the model reports a change to Mode, the handler switches the CovPeriod property's
' operational attribute to match the new mode.
#Region " Imports "

Imports System.ComponentModel
Imports Braretix.Network.Data
Imports Braretix.Network.Data.Lon
Imports Braretix.Network.Data.Lon.Drf
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Host.Shapes.ShapeExplorer
Imports Braretix.Shared.Properties

#End Region

Namespace Configuration.ShortStack.ViewModel


  ''' <summary>
  ''' ShortStackNetworkVariableInputResources ViewModel
  ''' </summary>
  <ResourceBlockInfo(GetType(ShortStackNetworkVariableInput))>
  Public Class ShortStackNetworkVariableInputResourceViewModel
    Inherits ShortStackNetworkVariableResourceViewModel


#Region "Properties"


#Region "Properties as children of the Default Value Category"

    ''' <summary>
    ''' Default behavior (template) when the network is not OK
    ''' </summary>
    <Category("Default Value")>
    <MergeInParent(True)>
    Public ReadOnly Property DefaultOutput As GenericProperty(Of TreeNodeBase)
      Get
        ' Registered only when the model's default value node is a StructureTreeNode; in that case
        ' the Default property below is never created.
        Return Me.Properties("DefaultOutput")
      End Get
    End Property

    <Category("Default Value")>
    <DisplayName("Value")>
    <Reportable(True, 40, "Default Value")>
    Public ReadOnly Property [Default] As PropertyWithUnits(Of Double)
      Get
        ' Registered only when the default value node is not a structure, so exactly one of
        ' Default and DefaultOutput exists.
        Return Me.Properties("Default")
      End Get
    End Property
#End Region

#Region "Properties as children of the LonWorks Properties Category"

    <Category("LonWorks Properties")>
    <DisplayName("Mode")>
    Public ReadOnly Property Mode As GenericProperty(Of ShortStackNetworkVariableInputMode)
      Get
        Return Me.Properties("Mode")
      End Get
    End Property

#End Region


#End Region

#Region "Constructor"

    Public Sub New(value As ShortStackNetworkVariableInputResource)
      MyBase.New(value)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Creates the view properties that this resource will display.
    ''' </summary>
    Protected Overrides Sub InitializeViewProperties()
      MyBase.InitializeViewProperties()

      With CType(Me.ModelResource, ShortStackNetworkVariableInputResource)
        Me.AddViewModelPropertyWithReference(.Mode, New GenericProperty(Of ShortStackNetworkVariableInputMode)(Me, "Mode"))

        If TypeOf (.DefaultOutput.ValueNode) Is StructureTreeNode Then
          ' A structured default is shown as the node itself, with Nothing as the model reference.
          Me.AddViewModelPropertyWithReference(Nothing, New GenericProperty(Of TreeNodeBase)(Me, "DefaultOutput", .DefaultOutput.ValueNode))
        Else
          Dim propertyWithUnits = TryCast(.DefaultOutput.ValueNode, IPropertyWithUnits)
          ' Units are applied and frozen only when the node implements IPropertyWithUnits and
          ' actually has units; otherwise the value is shown without units.
          If propertyWithUnits IsNot Nothing AndAlso propertyWithUnits.Units IsNot Nothing Then
            Me.AddViewModelPropertyWithReference(.DefaultOutput.ValueNode, New PropertyWithUnits(Of Double)(Me, "Default", propertyWithUnits.Units.Id))
            Me.Default.FreezeUnits = True
          Else
            Me.AddViewModelPropertyWithReference(.DefaultOutput.ValueNode, New PropertyWithUnits(Of Double)(Me, "Default"))
          End If

          'check if default has a Min/Max Restriction and add a range property on the ViewModel
          Dim propertyDefaultWithRange As ILimitedValue = TryCast(.DefaultOutput.ValueNode, ILimitedValue)
          If Not propertyDefaultWithRange Is Nothing Then
            ' The node's minimum and maximum are copied into a RangeAttribute on Default; nodes
            ' without ILimitedValue get no range.
            Me.Properties("Default").AddAttribute(New RangeAttribute(propertyDefaultWithRange.MinimumValue, propertyDefaultWithRange.MaximumValue))
          End If
        End If
      End With

      AddLonWorksProperties()

    End Sub

    Protected Overrides Sub OnModelResourceResourcePropertyChanged(sender As Object, e As ResourcePropertyChangedEventArgs)

      ' The base handler runs first. Only a change to the property named "Mode" is handled here,
      ' and the new value is read from this view model's Mode property.
      MyBase.OnModelResourceResourcePropertyChanged(sender, e)

      Select Case True
        Case e.Property.Name.Equals("Mode")
          Select Case Mode.Value
            ' if polled, cov period is not operational
            Case ShortStackNetworkVariableInputMode.StandardNci, ShortStackNetworkVariableInputMode.ApplicationSpecificNci

              Me.Properties("CovPeriod").AddAttribute(New OperationalAttribute(True))

            ' Every mode other than the two above marks CovPeriod as non-operational but writable.
            Case Else
              Me.Properties("CovPeriod").AddAttribute(New OperationalAttribute(False, PropertyOperationState.Writable))
          End Select
      End Select

    End Sub

#End Region

  End Class
End Namespace
