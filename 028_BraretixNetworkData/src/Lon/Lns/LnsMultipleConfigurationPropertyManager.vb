' Reads or writes a set of configuration property elements in offset order inside one transaction.
' The transaction is opened on the LnsNetwork of the first element after sorting. It is committed
' in a Finally block, so it ends even when a Save or Refresh throws, and the exception propagates
' after the commit. An empty list opens no transaction.
Imports Braretix.Shared.Collections.IList
Imports Braretix.Shared.Network.Data.Common
Imports Braretix.Shared.Network.Data.Multiple
Imports Braretix.Shared.Lon.Data.LonProperties.Network.Data.Lon
Imports RALNEZO.Network.Data.Common


Namespace Lon.Lns
    Public Class LnsMultipleConfigurationPropertyManager
        Inherits MultipleConfigurationPropertyManager

#Region "Public methods"

        ''' <summary>
        ''' Writes to the devices the value to the device.
        ''' </summary>
        Public Overrides Sub Write()
            ' Sorting happens here even for an empty list, whereas Read sorts only after checking
            ' the count.
            SortByOffset()

            If Not ConfigurationPropertyElements.Count = 0 Then
                CType(ConfigurationPropertyElements(0).Network, LnsNetwork).StartTransaction()
                Try
                    ' Elements are saved in ascending offset order, the order SortByOffset leaves
                    ' them in.
                    For Each element As ConfigurationPropertyElement In ConfigurationPropertyElements
                        element.Save(True)
                    Next
                Finally
                    ' Commit, not cancel: elements saved before a failing one stay committed.
                    CType(ConfigurationPropertyElements(0).Network, LnsNetwork).CommitTransaction()
                End Try
            End If
        End Sub


        ''' <summary>
        ''' Loads a value from device
        ''' </summary>
        ''' <param name="forceReadFromDevice"></param>
        Public Overrides Sub Read(ByVal forceReadFromDevice As Boolean)
            If Not ConfigurationPropertyElements.Count = 0 Then
                SortByOffset()

                CType(ConfigurationPropertyElements(0).Network, LnsNetwork).StartTransaction()
                Try
                    For Each element As ConfigurationPropertyElement In ConfigurationPropertyElements
                        ' forceReadFromDevice is passed to every element unchanged.
                        element.Refresh(forceReadFromDevice)
                    Next
                Finally
                    CType(ConfigurationPropertyElements(0).Network, LnsNetwork).CommitTransaction()
                End Try
            End If
        End Sub

#End Region

    End Class

End Namespace
