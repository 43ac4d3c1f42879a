// Stand-in for DropNet's DropNetClient (Dropbox API v1, OAuth1). The sign-in service (the retired
// API v1) is not rebuilt and there is no network: every call that would ask the server refuses
// with a DropboxException (401), as the service does for an app key it does not know.
using System;
using System.Net;
using System.Threading;
using DropNet.Exceptions;
using DropNet.Models;

namespace DropNet
{
  public class DropNetClient
  {
    private const string RefusedMessage = "Dropbox API v1 sign-in is not available (DropNet stand-in): the service refuses the app key.";

    private readonly string _apiKey;
    private readonly string _appSecret;
    private UserLogin _userLogin;

    public DropNetClient(string apiKey, string appSecret)
    {
      _apiKey = apiKey;
      _appSecret = appSecret;
    }

    /// <summary>Client for an account whose access token and secret were stored before.</summary>
    public DropNetClient(string apiKey, string appSecret, string userToken, string userSecret)
      : this(apiKey, appSecret)
    {
      _userLogin = new UserLogin { Token = userToken, Secret = userSecret };
    }

    /// <summary>Asks the service for a request token: refused.</summary>
    public UserLogin GetToken()
    {
      throw Refused();
    }

    /// <summary>The page where the user allows the app, for the request token held.</summary>
    public string BuildAuthorizeUrl(string callback)
    {
      string url = "https://www.dropbox.com/1/oauth/authorize?oauth_token=" + Uri.EscapeDataString(_userLogin?.Token ?? string.Empty);
      return string.IsNullOrEmpty(callback) ? url : url + "&oauth_callback=" + Uri.EscapeDataString(callback);
    }

    /// <summary>Exchanges the request token for an access token: refused.</summary>
    public UserLogin GetAccessToken()
    {
      throw Refused();
    }

    public AccountInfo Account_Info()
    {
      throw Refused();
    }

    /// <summary>Calls failure on a worker thread, as the service's answer would arrive.</summary>
    public void GetMetaDataAsync(string path, string hash, Action<MetaData> success, Action<DropboxException> failure)
    {
      ThreadPool.QueueUserWorkItem(_ => failure(Refused()));
    }

    private static DropboxException Refused()
    {
      return new DropboxException(RefusedMessage, HttpStatusCode.Unauthorized);
    }
  }
}
