' Resource store that turns every Bitmap it loads into a version tinted with the color given at
' construction. It then releases the loaded bitmap through CustomizablePropertyManager. Resources
' that are not bitmaps pass through unchanged.
Imports Braretix.Shared.Tools
Imports Braretix.Shared.Runtime
Imports System.Resources

Public Class ResourceImageConversionManager
  Inherits ResourceObjectStore

#Region "Definition des attributes privés"

  Private m_Color As Color

#End Region

#Region "Methodes Publiques"

  Public Sub New(ByVal manager As ResourceManager, ByVal color As Color)
    MyBase.New(manager)
    Me.m_Color = color
  End Sub

#End Region

#Region "Methodes Protegées"

  Protected Overrides Function GetResourcesObject(ByVal key As String) As Object

    Dim result As Object = MyBase.GetResourcesObject(key)

    If TypeOf result Is Bitmap Then

      ' The loaded bitmap is kept in oldResult because result is overwritten by the converted
      ' image, and only the loaded one is handed to DisposeImage.
      Dim oldResult As Bitmap = CType(result, Bitmap)
      result = ImageTools.ConvertToColor(CType(result, Bitmap), Me.m_Color)
      CustomizablePropertyManager.DisposeImage(oldResult)
    End If

    Return result
  End Function

#End Region

End Class
