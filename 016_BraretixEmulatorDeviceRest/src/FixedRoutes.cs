namespace Braretix.Emulator.Device.Rest
{
    /// <summary>
    /// Route segments shared by the controllers
    /// </summary>
    public static class FixedRoutes
    {
        /// <summary>
        /// Values of the encode route parameter
        /// </summary>
        public static class Encode
        {
            public const string Xml = "xml";
        }

        /// <summary>
        /// nLight protocol routes
        /// </summary>
        public static class Nlight
        {
            public const string Devices = "devices";
            public const string Profiles = "profiles";
            public const string Channels = "channels";
        }
    }
}
