Namespace Lon.Lns.Plugin

    ''' <summary>
    ''' Commands ID List.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CommandId
        ' Guessed value (no file settles it): no command.
        Unknown = 0
        'Database
        [New] = 1
        EditSource = 2
        'Network
        BuildImage = 10
        Commission = 11
        Load = 12
        Configure = 13
        Calibrate = 14
        Connect = 15
        'device
        Browse = 20
        Monitor = 21
        Control = 22
        Report = 23
        Properties = 24
        Online = 30
        Offline = 31
        Reset = 32
        Test = 33
        Wink = 34
        Debug = 35
        Uninstall = 40
        Replace = 41
        'File
        Register = 50
        Unregister = 51
        'Recovery
        Recover = 60
        MonitorRecovery = 61
        'Custom
        UserStart = 10000
        'Obsolete registering in LNS plugin (in the OJ4 plugin, see LonMonServer in common folder).
        RegisterInRegistryOnly = 10050
        ''' <summary>
        ''' Both registry-only IDs equal UserStart plus the Register or Unregister ID, for example
        ''' 10000 + 51 = 10051.
        ''' </summary>
        UnregisterFromRegistryOnly = 10051

    End Enum

    ''' <summary>
    ''' Commands Scopes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum CommandScope
        [ObjectServer] = 1
        [System] = 2
        [Device] = 3
        LonMarkObject = 4
    End Enum

    ''' <summary>
    ''' Plugin Scope.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum PluginScope
        ''' <summary>
        ''' These values equal the matching CommandScope members, so a cast between the two keeps
        ''' the meaning.
        ''' </summary>
        [ObjectServer] = 1
        [System] = 2
        [Device] = 3
    End Enum

    ''' <summary>
    ''' Device Scopes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum DeviceScope
        ''' <summary>
        ''' The codes 3 and 4 match CommandScope.Device and CommandScope.LonMarkObject.
        ''' </summary>
        [Device] = 3
        LonMarkObject = 4
        ' Guessed value (no file settles it).
        Program = 5
    End Enum
End Namespace
