Imports Braretix.Gpl.Model.Configuration.ShortStack.Variables
Imports Braretix.Network.Data
Imports Braretix.Network.Win

Namespace UIPlatforms.ShortStack
''' <summary>
''' Edits the data point path of a live variable reference as text ("Entity\root/member"); the
''' path is looked up on Device and marked in error when the device has no such data point.
''' </summary>
Public Class ShortStackDataPointEditor
    Inherits TextPropertyEditor

    ''' <summary>
    ''' The device the path is resolved against; without one, any path is taken.
    ''' </summary>
    Public Property Device As IDevice

    Protected Overrides Sub WritePropertyValue()
        MyBase.WritePropertyValue()

        Dim path = TryCast(BoundProperty?.Value, String)
        If Device IsNot Nothing AndAlso Not String.IsNullOrEmpty(path) AndAlso ShortStackLiveVariableCreationHelper.GetDataPointNode(Device, path) Is Nothing Then
            CustomError = "The data point was not found on the device."
        Else
            CustomError = String.Empty
        End If
    End Sub
End Class
End Namespace
