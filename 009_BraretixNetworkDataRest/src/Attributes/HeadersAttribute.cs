using System;

namespace Braretix.Network.Data.Rest.Attributes
{
  /// <summary>
  /// Rest command subclass attribute.
  /// Sets expected response's headers.
  /// </summary>
  [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
  public class HeadersAttribute : Attribute
  {
    /// <summary>
    /// Value specifying headers list.
    /// </summary>
    public string Headers { get; }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="headers">expected response headers list.</param>
    public HeadersAttribute(string headers)
    {
      Headers = headers;
    }
  }
}
