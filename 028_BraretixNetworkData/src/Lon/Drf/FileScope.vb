Namespace Lon.Drf

    ''' <summary>
    ''' Scope of a LonMark resource file, from the standard set up to the files of one product.
    ''' The scopes between Standard and Product step by one: catalogs search them downwards.
    ''' </summary>
    Public Enum FileScope
        ''' <summary>Placeholder replaced by the scope of the first file found.</summary>
        First = -1
        Standard = 0
        DeviceClass = 1
        Subclass = 2
        Manufacturer = 3
        ManufacturerAndDeviceClass = 4
        ManufacturerDeviceClassAndSubclass = 5
        ManufacturerDeviceClassSubclassAndModel = 6
        Product = 6
        [Global] = -2
    End Enum

    ''' <summary>
    ''' Where the files of a DRF catalog come from.
    ''' </summary>
    <Flags>
    Public Enum DrfCatalogSourceType
        Ldrf = 1
        Xml = 2
        Mixed = Ldrf Or Xml
        Local = 4
        ' Names the callers use for the same sources: the LonWorks global catalog is made of LDRF files.
        [Global] = Ldrf
        DrfFiles = Ldrf
        XmlOnly = Xml
        XmlFolders = Xml
    End Enum

    ''' <summary>
    ''' Kind of a node of a type tree.
    ''' </summary>
    Public Enum NodeType
        Unknown
        Null
        SignedChar
        UnsignedChar
        SignedShort
        UnsignedShort
        SignedLong
        UnsignedLong
        SignedQuad
        UnsignedQuad
        S24
        Float
        DoubleFloat
        Enumeration
        BitField
        Array
        Struct
        Union
        Reference
        Type
        TypeSet
        EnumerationSet
        UnionSet
        NVType
        NVTypeSet
        SNVTClass
        SCPTClass
        [Boolean]
    End Enum

    ''' <summary>
    ''' Request sent to a LonMark object (Node Object request codes).
    ''' </summary>
    Public Enum ObjectRequest
        Normal = 0
        Disabled = 1
        Disable = 1
        UpdateStatus = 2
        SelfTest = 3
        UpdateAlarm = 4
        ReportMask = 5
        Override = 6
        Enable = 7
        RemoveOverride = 8
        ClearStatus = 9
        ClearAlarm = 10
        Reset = 17
        Restart
        EnterLearnMode
        PrepareDownload
        CommitDownload
        OfflineForDownload
        ' Guessed values (no file settles them).
        ValueOnly
        ReleaseMemory
        StopObjectCode
    End Enum

End Namespace
