/*
 * Declares the single parameterless ConfigureSecondChance method for resources to implement.
 */
namespace Braretix.Emulator.Device.Configuration
{
    public interface IResourceConfigureSecondChance
    {
        void ConfigureSecondChance();
    }
}
