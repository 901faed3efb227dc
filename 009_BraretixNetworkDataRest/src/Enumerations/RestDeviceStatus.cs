/*
 * Device states: negative values mark undefined or offline, zero and above mark online states.
 */
namespace Braretix.Network.Data.Rest.Enumerations
{
  public enum RestDeviceStatus
  {
    Undefined = -1,
    NotOnline = -2,
    Operational = 0,
    UploadInProgress = 1,
    PoweringOff = 2
  }
}
