Imports System.IO
Imports Braretix.Shared.Runtime

Namespace Configuration

''' <summary>
''' Class that contains all of the general settings defined in the configuration file
''' </summary>
Partial Public Class GeneralSettings


    ''' <summary>
    ''' The path where the wirelesssensors file is stored
    ''' </summary>
    Public Shared ReadOnly Property WirelessSensorsFilePath() As String
        Get
            ' If the setting holds an absolute path, Path.Combine returns it and ignores the data
            ' directory.
            Return Path.Combine([Application].ApplicationDataDirectory, My.Settings.ShortStackWirelessSensorsXmlFile)
        End Get
    End Property

End Class
End Namespace
