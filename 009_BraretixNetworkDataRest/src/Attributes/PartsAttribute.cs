using System;

namespace Braretix.Network.Data.Rest.Attributes
{
  /// <summary>
  /// Rest command subclass attribute.
  /// Sets rest command's resource parts.
  /// </summary>
  [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
  public class PartsAttribute : Attribute
  {
    /// <summary>
    /// Value specifying command's resource parts.
    /// </summary>
    public string Parts { get; }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="parts">Rest command parts.</param>
    public PartsAttribute(string parts)
    {
      Parts = parts;
    }
  }
}
