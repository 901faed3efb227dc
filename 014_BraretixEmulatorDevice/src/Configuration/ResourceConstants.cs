namespace Braretix.Emulator.Device.Configuration
{
    /// <summary>
    /// Memory element numbers shared by the BACnet/IP and MS/TP resources
    /// </summary>
    public static class ResourceConstants
    {
        /// <summary>
        /// Output resource memory elements: the numbers both engines give these slots
        /// </summary>
        public static class Resources
        {
            public const int HardwareOutput = 25;
            public const int HardwareOutputFlag = 26;
            /// <summary>
            /// Event state of the output
            /// </summary>
            public const int OutputResourceMemory = 27;
            public const int HardwareOutputReliability = 28;
            public const int HardwareOutputPriority = 88;
            public const int UpdateReceived = 98;
            public const int ForceResourceMemory = 102;
            public const int PriorityEffectiveValue = 112;
            /// <summary>
            /// Alarm value of the output
            /// </summary>
            public const int OutputResourceSetpoint = 118;
            public const int HardwareOutputTrigger = 175;
            public const int BacnetChangeOfStateCount = 179;
            public const int BacnetElapsedActiveTime = 180;
        }
    }

    /// <summary>
    /// Names of the resource properties read from the configuration
    /// </summary>
    public static class PropertyConstants
    {
        public const string ReverseAction = "ReverseAction";
    }

    /// <summary>
    /// BACnet command priorities the resources write with
    /// </summary>
    public static class BacnetPriority
    {
        /// <summary>
        /// Manual operator priority
        /// </summary>
        public const int HVAC_8 = 8;
        /// <summary>
        /// Priority the IP user program writes with
        /// </summary>
        public const int GENERIC_NORMAL = 16;
    }
}
