namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion
{
    /// <summary>
    /// Interface that must be implemented by device conversion to use state text functionnalities
    /// </summary>
    public interface ISupportStateText
    {
        /// <summary>
        /// Gets the state text index.
        /// </summary>
        int Index { get; }

        /// <summary>
        /// Gets or sets the state text helper.
        /// </summary>
        /// <value>The state helper.</value>
        StateTextHelper StateTextHelper { get; set; }
    }
}
