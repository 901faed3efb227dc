' Wraps a short-stack VAV differential-pressure resource for display, exposing its COV timing
' properties through ICovSubscribableObject and limiting every COV increment property it holds.
' Properties are set up in InitializeViewProperties. Later model changes to CovIncrement are
' pushed to the unit of the matching view property.
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Shared.Collections
Imports Braretix.Gpl.Model.Shapes.Blocks.ShortStack
Imports Braretix.Shared.Properties

Namespace Configuration.ShortStack.ViewModel
    <Configuration.ResourceBlockInfo(GetType(ShortStackDiffPressure))>
    Public Class ShortStackVavDiffPressureResourceViewModel
        Inherits ShortStackResourceViewModel

        Implements ICovSubscribableObject

        Private ReadOnly Property ICovSubscribableObject_CovMinSendTime As ObjectProperty Implements ICovSubscribableObject.CovMinSendTime
            Get
                ' Contains is checked first, so a resource without this property yields Nothing
                ' instead of indexing a missing name. CovPeriod below follows the same rule.
                Return If(Properties.Contains("CovMinSendTime"), Properties("CovMinSendTime"), Nothing)
            End Get
        End Property

        Private ReadOnly Property ICovSubscribableObject_CovPeriod As ObjectProperty Implements ICovSubscribableObject.CovPeriod
            Get
                Return If(Properties.Contains("CovPeriod"), Properties("CovPeriod"), Nothing)
            End Get
        End Property

        Public Sub New(value As ShortStackVavDiffPressureResource)
            MyBase.New(value)
        End Sub

        Protected Overrides Sub InitializeViewProperties()
            MyBase.InitializeViewProperties()
            AddLonWorksProperties()

            ' The match is a case-insensitive substring test, so any property whose name contains
            ' "covincrement", such as "CovIncrement", gets precision 16 and a range of 0 to 32767.
            For Each prop In Properties
                If prop.Name.ToLower.Contains("covincrement") Then
                    prop.AddAttribute(New NumericPrecisionAttribute(16))
                    prop.AddAttribute(New RangeAttribute(0, Int16.MaxValue))
                End If
            Next
        End Sub

        Protected Overrides Sub OnModelResourcePropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            MyBase.OnModelResourcePropertyChanged(sender, e)
            Select Case e.PropertyName
                Case "CovIncrement"
                    ' The view property's unit is refreshed from the model's new CovIncrement
                    ' value, so the two stay aligned after an edit on the model side.
                    UpdatePropertyUnit(CType(Properties("CovIncrement"), Braretix.Network.Data.IPropertyWithUnits), CType(ModelResource, ShortStackVavDiffPressureResource).CovIncrement)
            End Select
        End Sub
    End Class
End Namespace
