using System;

namespace Braretix.Emulator.Device.Configuration.MSTP.Conversion
{
    /// <summary>
    /// Contains extension methods for byte arrays
    /// </summary>
    public static class ByteArrayExtensions
    {
        /// <summary>
        /// Gets a copy of <paramref name="length"/> bytes of the array, starting at <paramref name="startIndex"/>
        /// </summary>
        public static byte[] GetRange(this byte[] array, int startIndex, int length)
        {
            var result = new byte[length];
            Array.Copy(array, startIndex, result, 0, length);
            return result;
        }
    }
}
