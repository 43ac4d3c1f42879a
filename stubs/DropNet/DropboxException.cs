// Stand-in for DropNet's DropboxException: a failed service call with its HTTP status.
using System;
using System.Net;

namespace DropNet.Exceptions
{
  public class DropboxException : Exception
  {
    public HttpStatusCode StatusCode { get; private set; }

    public DropboxException(string message, HttpStatusCode statusCode) : base(message)
    {
      StatusCode = statusCode;
    }
  }
}
