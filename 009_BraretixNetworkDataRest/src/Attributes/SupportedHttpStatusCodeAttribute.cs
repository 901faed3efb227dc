/*
 * Lets a class name one HTTP status code it supports. Because AllowMultiple is true, a class can
 * carry several of these, each read through StatusCode.
 */
using System;
using System.Net;

namespace Braretix.Network.Data.Rest.Attributes
{
  [AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
  public class SupportedHttpStatusCodeAttribute : Attribute
  {
    private HttpStatusCode m_StatusCode;
    public HttpStatusCode StatusCode
    {
      get => m_StatusCode;
      set => m_StatusCode = value;
    }

    public SupportedHttpStatusCodeAttribute(HttpStatusCode statusCode)
    {
      m_StatusCode = statusCode;
    }
  }
}
