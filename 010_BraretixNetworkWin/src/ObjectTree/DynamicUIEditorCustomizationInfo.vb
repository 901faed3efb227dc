Option Strict On
Option Explicit On

Namespace ObjectTree


  ''' <summary>
  ''' A base class that holds the necessary information required to customize the editor.<br/>
  ''' This class is meant to be subclassed and show hold all required information to correctly customize the [cref=PropertyRelatedEditorContentChangedEventArgs] provided by the concerned provider.
  ''' </summary>
  Public MustInherit Class DynamicUIEditorCustomizationInfo

#Region "Properties"
#End Region

#Region "Events"
#End Region

#Region "Methods"
#End Region

#Region "Initialization"
    ''' <summary>
    ''' Initializes a new instance of the [cref=DynamicUIEditorCustomizationInfo] class.
    ''' </summary>
    Protected Sub New()

    End Sub
#End Region

  End Class

End Namespace
