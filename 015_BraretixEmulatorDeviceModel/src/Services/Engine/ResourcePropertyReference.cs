namespace Braretix.Emulator.Device.Model.Services.Engine
{
    /// <summary>
    /// Resource property reference
    /// </summary>
    public class ResourcePropertyReference
    {
        /// <summary>
        /// Property
        /// </summary>
        public int Property { get; set; }

        /// <summary>
        /// Module index
        /// </summary>
        public int ModuleIndex { get; set; }

        /// <summary>
        /// Resource index
        /// </summary>
        public int ResourceIndex { get; set; }

        /// <summary>
        /// Value
        /// </summary>
        public float Value { get; set; }
    }
}
