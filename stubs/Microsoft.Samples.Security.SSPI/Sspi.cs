// Stand-in for the SSPI sample library (Microsoft.Samples.Security.SSPI) that 024 IASecurityBridge calls.
// Windows SSPI (Negotiate) can't be had here: this plain replacement runs a three-leg token exchange
// between a ClientContext and a ServerContext of this process (the client sends its user name, the
// server answers a random challenge, the client returns it) and "impersonates" the client by setting
// Thread.CurrentPrincipal. Only the members 024 calls are here.
using System;
using System.Security.Principal;
using System.Text;
using System.Threading;

namespace Microsoft.Samples.Security.SSPI
{
  public class Credential
  {
    public enum Package { Negotiate }

    protected Credential(Package package) { }
  }

  public class ServerCredential : Credential
  {
    public ServerCredential(Package package) : base(package) { }
  }

  public class ClientCredential : Credential
  {
    public ClientCredential(Package package) : base(package) { }
  }

  public class ClientContext
  {
    [Flags]
    public enum ContextAttributeFlags { None = 0 }

    readonly string _user = Environment.UserName;

    public byte[] Token { get; private set; }
    public bool ContinueProcessing { get; private set; }

    public ClientContext(ClientCredential credential, string target, ContextAttributeFlags flags)
    {
      Token = Encoding.UTF8.GetBytes("NEGOTIATE:" + _user);
      ContinueProcessing = true;
    }

    // Answers the server's challenge; a token that is no challenge ends the exchange.
    public void Initialize(byte[] serverToken)
    {
      string s = serverToken == null ? "" : Encoding.UTF8.GetString(serverToken);
      ContinueProcessing = false;
      Token = s.StartsWith("CHALLENGE:") ? Encoding.UTF8.GetBytes("AUTH:" + _user + ":" + s.Substring(10)) : null;
    }
  }

  public class ServerContext
  {
    readonly string _challenge = Guid.NewGuid().ToString("N");
    string _client, _accepted;
    IPrincipal _saved;

    public byte[] Token { get; private set; }

    public ServerContext(ServerCredential credential, byte[] clientToken)
    {
      string s = clientToken == null ? "" : Encoding.UTF8.GetString(clientToken);
      if (!s.StartsWith("NEGOTIATE:")) throw new InvalidOperationException("The token supplied to the function is invalid");
      _client = s.Substring(10);
      Token = Encoding.UTF8.GetBytes("CHALLENGE:" + _challenge);
    }

    public void Accept(byte[] clientResponse)
    {
      string s = clientResponse == null ? "" : Encoding.UTF8.GetString(clientResponse);
      if (s != "AUTH:" + _client + ":" + _challenge) throw new InvalidOperationException("The logon attempt failed");
      _accepted = _client;
      Token = Encoding.UTF8.GetBytes("DONE");
    }

    public void ImpersonateClient()
    {
      if (_accepted == null) throw new InvalidOperationException("The security context is incomplete");
      _saved = Thread.CurrentPrincipal;
      Thread.CurrentPrincipal = new GenericPrincipal(new GenericIdentity(_accepted, "Negotiate"), null);
    }

    public void RevertImpersonation()
    {
      if (_saved != null) Thread.CurrentPrincipal = _saved;
      _saved = null;
    }
  }
}
