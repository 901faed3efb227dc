' Swaps toolbar tool images for customised ones looked up by the hosting form's type. Execute
' finds the form through the control passed as the first parameter, then resolves a key type. It
' tries each registered ".images" type the form derives from, and failing that, searches the
' form's child controls for an exact type match. For every tool key with a stored value, the small
' image is replaced, and a "Large" key does the same for the large image. Replaced images are
' collected and disposed together once every tool has been updated.
Imports System.Reflection
Imports Braretix.Shared.Runtime
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars

Public Class UltraToolImagesManager : Inherits Action

#Region "Fields"
    Private m_BaseKeyTypes As List(Of Type) = Nothing
#End Region

#Region "Properties"
    Protected ReadOnly Property BaseKeyTypes As List(Of Type)
        Get
            ' Built on first access and kept for the life of this instance, so keys registered
            ' later are not seen.
            If m_BaseKeyTypes Is Nothing Then m_BaseKeyTypes = Me.GetBaseKeyTypeList
            Return m_BaseKeyTypes
        End Get
    End Property

#End Region

#Region "Public methods"

    Public Overrides Sub Execute(value As Object, ParamArray params() As Object)
        ' DirectCast throws for a non-null value of another type, while Nothing falls through to
        ' the early return below.
        Dim toolManager As UltraToolbarsManager = DirectCast(value, UltraToolbarsManager)
        ' A missing, empty or non-Control first parameter leaves no form, so nothing is changed.
        Dim control As Control = If(params Is Nothing OrElse params.Length = 0, Nothing, TryCast(params(0), Control))
        Dim form As Form = If(control Is Nothing, Nothing, control.FindForm)
        If toolManager Is Nothing OrElse form Is Nothing Then Return
        Dim type As Type = Me.GetBaseKeyType(form)
        If type Is Nothing Then Return
        Dim imagesToClear As New List(Of System.Drawing.Bitmap)
        For Each tool As ToolBase In toolManager.Tools
            If CustomizablePropertyManager.Exists(type, tool.Key) Then
                Dim actualImage As Image = DirectCast(tool.SharedProps.AppearancesSmall.Appearance.Image, Image)
                Dim newImage As Image = DirectCast(CustomizablePropertyManager.GetPropertyValue(type, tool.Key), Image)
                ' A current image that is already the customized one (an earlier run applied it)
                ' is not queued, and processing goes on with the next tools.
                If newImage IsNot actualImage Then
                    ' The old image is queued only when both images exist; if the stored value is
                    ' Nothing, the tool loses its image and the old one is not disposed here.
                    If actualImage IsNot Nothing AndAlso newImage IsNot Nothing Then
                        imagesToClear.Add(DirectCast(actualImage, System.Drawing.Bitmap))
                    End If
                End If
                tool.SharedProps.AppearancesSmall.Appearance.Image = newImage
            End If

            If CustomizablePropertyManager.Exists(type, tool.Key & "Large") Then
                Dim newLargeImage As Object = CustomizablePropertyManager.GetPropertyValue(type, tool.Key & "Large")
                ' The identity check keeps the image being applied from also being queued for
                ' disposal.
                If tool.SharedProps.AppearancesLarge.Appearance.Image IsNot Nothing AndAlso tool.SharedProps.AppearancesLarge.Appearance.Image IsNot newLargeImage Then
                    imagesToClear.Add(DirectCast(tool.SharedProps.AppearancesLarge.Appearance.Image, System.Drawing.Bitmap))
                End If
                tool.SharedProps.AppearancesLarge.Appearance.Image = newLargeImage
            End If
        Next
        ' Disposal waits until after the loop, so no image is disposed while later tools are still
        ' being compared and reassigned.
        CustomizablePropertyManager.DisposeImages(imagesToClear.ToArray)
        imagesToClear.Clear()
    End Sub

#End Region

#Region "Private methods"
    'On récupère depuis l'ensemble des valeurs customizables, le seul dont sa clef repondre au modele NomDuFormulaire.images
    ' le type du formulaire qui nous interesse
    Private Function GetBaseKeyType(ByVal form As Form) As Type
        Dim returnValue As Type = Nothing
        Dim types As List(Of Type) = Me.BaseKeyTypes
        For Each type As Type In types
            ' The form may be a subclass of the registered type, and the first match in the key
            ' enumeration order wins.
            If type.IsAssignableFrom(form.GetType) Then
                returnValue = type
                Exit For
            End If
        Next
        If returnValue Is Nothing Then returnValue = Me.GetControlType(form, types)
        Return returnValue
    End Function

    Private Function GetControlType(ByVal control As Control, ByVal baseKeyTypes As List(Of Type)) As Type
        Dim returnValue As Type = Nothing
        ' Depth-first search needing an exact type match, which returns the first control found in
        ' Controls order.
        If baseKeyTypes.Contains(control.GetType) Then
            returnValue = control.GetType
        ElseIf control.Controls.Count > 0 Then
            For Each ctrl As Control In control.Controls
                Dim type As Type = Me.GetControlType(ctrl, baseKeyTypes)
                If type IsNot Nothing Then
                    returnValue = type
                    Exit For
                End If
            Next
        End If

        Return returnValue
    End Function

    Private Function GetBaseKeyTypeList() As List(Of Type)
        Dim returnValue As List(Of Type) = New List(Of Type)
        For Each key As String In CustomizablePropertyManager.Values.Keys
            ' A key such as "X.images" adds the type stored under that same key.
            If key.EndsWith(".images") Then
                returnValue.Add(CustomizablePropertyManager.Types(key))
            End If
        Next

        Return returnValue
    End Function

    Private Function FindOwner(ByVal value As Control, ByVal form As Form) As Control
        Dim returnValue As Control
        ' Climbs the parent chain until a control type has an "Images" value, never going above
        ' the given form.
        If CustomizablePropertyManager.Exists(value.GetType, "Images") Then
            returnValue = value
        ElseIf value.Parent IsNot Nothing AndAlso value IsNot form Then
            returnValue = Me.FindOwner(value.Parent, form)
        Else
            returnValue = Nothing
        End If

        Return returnValue
    End Function
#End Region
End Class
