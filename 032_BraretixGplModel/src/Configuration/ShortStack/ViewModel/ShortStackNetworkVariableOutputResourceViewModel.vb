' Presents an output network variable resource with only the base and LonWorks properties. It
' exposes its CovMinSendTime and CovPeriod view properties through ICovSubscribableObject.
#Region " Imports "

Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Host.Shapes.ShapeExplorer
Imports Braretix.Shared.Properties

#End Region

Namespace Configuration.ShortStack.ViewModel


  ''' <summary>
  ''' ShortStackNetworkVariableOutputResources ViewModel
  ''' </summary>
  <ResourceBlockInfo(GetType(ShortStackNetworkVariableOutput))>
  Public Class ShortStackNetworkVariableOutputResourceViewModel
    Inherits ShortStackNetworkVariableResourceViewModel
    Implements ICovSubscribableObject


#Region "Constructor"

    Public Sub New(value As ShortStackNetworkVariableOutputResource)
      MyBase.New(value)
    End Sub

#End Region

#Region " Properties of ICovSubscribableObject"

    Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
      Get
        ' Returns Nothing instead of failing when no property of that name was registered, so
        ' callers of the interface must check for it.
        If Me.Properties.Contains("CovMinSendTime") Then
          Return Me.Properties.Item("CovMinSendTime")
        Else
          Return Nothing
        End If
      End Get
    End Property

    Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
      Get
        ' Same lookup as for CovMinSendTime, applied to the CovPeriod key.
        If Me.Properties.Contains("CovPeriod") Then
          Return Me.Properties.Item("CovPeriod")
        Else
          Return Nothing
        End If
      End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Creates the view properties that this resource will display.
    ''' </summary>
    Protected Overrides Sub InitializeViewProperties()
      ' Adds no properties of its own; the LonWorks properties follow the base ones.
      MyBase.InitializeViewProperties()

      AddLonWorksProperties()
    End Sub

#End Region

  End Class
End Namespace
