using System;

namespace Braretix.Network.Data.Rest.Attributes
{
  /// <summary>
  /// Rest command subclass attribute.
  /// Allows to associate some method versions with super class and restrict supported values. 
  /// </summary>
  [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
  public class ApiVersionAttribute : Attribute
  {
    /// <summary>
    /// Value specifying Rest command class static method versions.
    /// </summary>
    public uint[] StaticVersions { get; }

    /// <summary>
    /// Value specifying a property name. The property allows to set the supported 
    /// Rest command class method versions. 
    /// </summary>
    public string DynamicVersionsPropertyName { get; }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="staticVersion">Supported version for Rest command method.</param>
    public ApiVersionAttribute(uint staticVersion) : this(new[] { staticVersion }) { }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="staticVersions">Supported versions for Rest command method.</param>
    public ApiVersionAttribute(uint[] staticVersions)
    {
      StaticVersions = staticVersions;
    }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="dynamicVersionsPropertyName">Property name defining Rest command class method versions.</param>
    public ApiVersionAttribute(string dynamicVersionsPropertyName)
    {
      DynamicVersionsPropertyName = dynamicVersionsPropertyName;
    }
  }
}
