' Checks a pair of numeric properties, shown as editors inside one owner control, for non-numeric
' values and for a minimum above the maximum. CheckPropertiesErrors finds both editors, reads
' their current errors and values, and sets CustomError on each. IsInExternalError tells whether
' an existing error came from somewhere else, and such an error is left alone.
Option Strict Off
Imports Braretix.Network.Data
Imports Braretix.Network.Win
Imports Braretix.Shared.Properties
Namespace UIPlatforms
Public Class PairNumericPropertiesValidationHelper
#Region "MinMaxPropertiesEvents"

    Public Shared Sub CheckPropertiesErrors(propMinValue As ObjectProperty, propMaxValue As ObjectProperty, ownerControl As Control)
        If propMinValue Is Nothing OrElse propMaxValue Is Nothing Then
            Return
        End If

        ' If either property or either editor is missing, nothing is checked or cleared.
        Dim ctlMaxPresentValue As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(ownerControl, propMaxValue)
        Dim ctlMinPresentValue As PropertyEditor = ObjectBindingHelper.FindPropertyEditorControl(ownerControl, propMinValue)
        If ctlMaxPresentValue Is Nothing OrElse ctlMinPresentValue Is Nothing Then
            Return
        End If

        Dim errActualMaxValue As String = ctlMaxPresentValue.EffectiveError
        Dim errActualMinValue As String = ctlMinPresentValue.EffectiveError
        Dim errNanMaxValue As String = String.Format("{0} must be a number", propMaxValue.DisplayName)
        Dim errNanMinValue As String = String.Format("{0} must be a number", propMinValue.DisplayName)
        Dim errLogicOrder As String = String.Format("{0} must not be greater than {1}.", propMinValue.DisplayName, propMaxValue.DisplayName)
        Dim minPresentValue As Double = If(TypeOf propMinValue Is IPropertyWithUnits,
                                                 CType(propMinValue, IPropertyWithUnits).BaseValue,
                                                 CType(propMinValue.Value, Double))
        Dim maxPresentValue As Double = If(TypeOf propMaxValue Is IPropertyWithUnits,
                                                 CType(propMaxValue, IPropertyWithUnits).BaseValue,
                                                 CType(propMaxValue.Value, Double))

        ' An editor holding an error from elsewhere keeps it. When both editors have one, the pair
        ' is not compared at all.
        If IsInExternalError(errActualMaxValue, errNanMaxValue, errLogicOrder) AndAlso IsInExternalError(errActualMinValue, errNanMinValue, errLogicOrder) Then
            Return
        End If

        ' While the max side has an outside error, the values cannot be ordered, so the min side
        ' only gets its own NaN check.
        If IsInExternalError(errActualMaxValue, errNanMaxValue, errLogicOrder) Then
            ctlMinPresentValue.CustomError = If(Double.IsNaN(minPresentValue), errNanMinValue, String.Empty)
            Return
        End If

        If IsInExternalError(errActualMinValue, errNanMinValue, errLogicOrder) Then
            ctlMaxPresentValue.CustomError = If(Double.IsNaN(maxPresentValue), errNanMaxValue, String.Empty)
            Return
        End If

        ' NaN fails every comparison, so it is handled before the ordering test. Each NaN side
        ' gets its own message and a valid side is cleared.
        If Double.IsNaN(maxPresentValue) OrElse Double.IsNaN(minPresentValue) Then
            ctlMaxPresentValue.CustomError = If(Double.IsNaN(maxPresentValue), errNanMaxValue, String.Empty)
            ctlMinPresentValue.CustomError = If(Double.IsNaN(minPresentValue), errNanMinValue, String.Empty)
            Return
        End If

        ' Equal bounds pass. With min 5 and max 3, 3 < 5, so both editors show the same ordering
        ' message.
        If maxPresentValue < minPresentValue Then
            ctlMaxPresentValue.CustomError = errLogicOrder
            ctlMinPresentValue.CustomError = errLogicOrder
            Return
        End If

        ' Clearing both here also removes this helper's messages left from an earlier call.
        ctlMaxPresentValue.CustomError = String.Empty
        ctlMinPresentValue.CustomError = String.Empty
    End Sub

    ''' <summary>
    ''' Only a non-empty message that differs from both texts built here counts as outside, so this
    ''' helper's own earlier messages never block a new check.
    ''' </summary>
    Private Shared Function IsInExternalError(currentErrorDescription As String, errorNanDescription As String, errorLogicOrderDescription As String) As Boolean
        Return Not String.IsNullOrEmpty(currentErrorDescription) _
                AndAlso currentErrorDescription <> errorNanDescription _
               AndAlso currentErrorDescription <> errorLogicOrderDescription
    End Function
#End Region

End Class
End Namespace
