Namespace Lon.Xif
''' <summary>
''' A parameter_type of 0 to 2 specifies a variable configuration property, as does a parameter_type 128 or higher for IzoT devices. Parameter types 0 to 2 are configuration properties whose names begin with nc, nfc, or NFC followed by a number. Parameter type 0 variables (with names beginning with nc and nFC) are stored in the NCI. Parameter types 1 and 2 variables (with names beginning with nfc and NFC) are stored in the nv configuration control pages in the EEPROM.
''' A parameter_type of 3 to 4 specifies an object configuration property that is not bound to a specific network variable, for example an object calibration value that is used by all network variables in the object. Parameter type 3 and 4 configuration properties are managed within the object instance. The object-wide configuration property for a configuration object instance is given a self documentation of __property.
''' A parameter_type of 5 to 6 specifies a device configuration property which is not bound to a specific object instance. The name of a device property is given a self documentation of __property_objectid, where objectid is the object identifier number. The name of the property before the period in fully qualified name specifys, the default SCPT.
''' </summary>
''' <remarks></remarks>
Public Enum ConfigurationPropertyType
    ''' <summary>
    ''' 0 = variable read/write non-critical
    ''' </summary>
    VariableNci = 0
    ''' <summary>
    ''' 1 = variable read/write, accessible manually
    ''' </summary>
    Variable
    ''' <summary>
    ''' 2 = variable read-only, accessible manually
    ''' </summary>
    VariableReadOnly
    ''' <summary>
    ''' 3 = object, may be bound to a configuration network variable
    ''' </summary>
    [Object]
    ''' <summary>
    ''' 4 = read-only object configuration property variable, may be bound to a configuration network variable
    ''' </summary>
    ObjectReadOnly
    ''' <summary>
    ''' 5 = device property
    ''' </summary>
    Device
    ''' <summary>
    ''' 6 = read-only device property.
    ''' </summary>
    DeviceReadOnly
End Enum
End Namespace
