Option Strict On
Option Explicit On

Imports Braretix.Shared.Data.Attributes

Namespace Lon.Xif

    ''' <summary>
    ''' Defines the FileType
    ''' </summary>
    Public Enum FileType

        ''' <summary>
        ''' Template: File template 0 2
        ''' </summary>
        <DisplayName(FileType.Template, "FILE template 0 2")>
        Template

        ''' <summary>
        ''' Value: FILE value 1 1
        ''' </summary>
        <DisplayName(FileType.ReadWriteConfigurationProperty, "FILE value 1 1")>
        ReadWriteConfigurationProperty

        ''' <summary>
        ''' Value: FILE readOnly 2 1
        ''' </summary>
        <DisplayName(FileType.ReadOnlyConfigurationProperty, "FILE readOnly 2 1")>
        ReadOnlyConfigurationProperty

        ''' <summary>
        ''' Value: NVVAL
        ''' </summary>
        ''' <remarks>
        ''' 3 possible values: NVVAL, NCIVAL, MEMVAL
        ''' </remarks>
        <DisplayName(FileType.NetworkVariableConfigurationProperty, "NVVAL")>
        NetworkVariableConfigurationProperty

    End Enum

End Namespace
