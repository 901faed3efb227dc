using System;

namespace Braretix.Network.Data.Rest.Attributes
{
  /// <summary>
  /// Rest command subclass attribute.
  /// Sets expected http status codes.
  /// </summary>
  [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
  public class SupportedHttpStatusCodesAttribute : Attribute
  {
    /// <summary>
    /// Value specifying command's corresponding HTTP status code.
    /// </summary>
    public string SupportedHttpStatusCodes { get; }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="supportedHttpStatusCodes">Command's corresponding HTTP status code.</param>
    public SupportedHttpStatusCodesAttribute(string supportedHttpStatusCodes)
    {
      SupportedHttpStatusCodes = supportedHttpStatusCodes;
    }
  }
}
