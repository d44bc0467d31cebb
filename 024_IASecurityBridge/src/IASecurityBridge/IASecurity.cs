/*
 * Switches the calling thread to another Windows user and back, either by impersonating the client
 * of an SSPI Negotiate server context or by logging on with a username and password and
 * impersonating the resulting token. Static fields hold one shared session. GetTokenToSendToClient
 * and AcceptClientResponse build srvcntx, ChangeUser impersonates through it when it is set, and
 * RevertUser or LogoutUser undo the change. Other static helpers pass SSPI client and server
 * contexts around as plain objects, so callers can drive a Negotiate handshake on either side
 * without referencing the SSPI types.
 */
using System;
using System.Security.Principal;
using System.Security.Cryptography;
using System.Security.AccessControl;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using Microsoft.Samples.Security.SSPI;
using System.Security.Permissions;
using IAServiceCore;

namespace IASecurityBridge
{
  public class IASecurity
  {
    /// <summary>
    /// Identity from the last three-argument ChangeUser call; RevertUser and LogoutUser read it and
    /// clear it.
    /// </summary>
    static IAServiceIdentity id;
    /// <summary>
    /// Server context set by GetTokenToSendToClient; while it is non-null, ChangeUser impersonates
    /// its client instead of logging on with a password.
    /// </summary>
    static ServerContext srvcntx;
    #region DLL Import
    [DllImport("advapi32.dll", EntryPoint = "LogonUser", SetLastError = true)]
    public static extern bool LogonUser(
      String lpszUsername,
      String lpszDomain,
      String lpszPassword,
      int dwLogonType,
      int dwLogonProvider,
      ref IntPtr phToken // handle to a token
    );

    [DllImport("kernel32.dll", CharSet = CharSet.Auto)]
    public extern static bool CloseHandle(IntPtr handle);

    [DllImport("advapi32.dll", CharSet = CharSet.Auto, SetLastError = true)]
    public extern static bool DuplicateToken(
      IntPtr ExistingTokenHandle,
      int SECURITY_IMPERSONATION_LEVEL,
      // = 2 = SecurityImpersonation (Impersonate token for the new security context,
      ref IntPtr DuplicateTokenHandle
    );

    /// <summary>
    /// Returns nonzero on success; ChangeUser treats 0 as failure.
    /// </summary>
    [DllImport("advapi32", SetLastError = true)]
    public static extern int ImpersonateLoggedOnUser(
      IntPtr phToken
    );

    [DllImport("advapi32", SetLastError = true)]
    public static extern bool RevertToSelf();
    #endregion

    public static bool ChangeUser(string username, string pw, out string error_reason)
    {
      // Passes the shared srvcntx and writes any new identity into the static id field.
      return ChangeUser(username, pw, srvcntx, out id, out error_reason);
    }

    public static bool ChangeUser(string username, string pw, object _srv, out IAServiceIdentity id, out string error_reason)
    {
      // A non-null object that is not a ServerContext makes this cast throw, while null passes
      // through and selects the password path.
      ServerContext si_srvcntx = (ServerContext)_srv;
      id = null;
      error_reason = null;

      // With a context, username and pw are ignored and id stays null, so ResetUser later reverts
      // through the context rather than through an identity.
      if (si_srvcntx != null) {
        try
        {
          si_srvcntx.ImpersonateClient();
          return true;
        }
        catch (Exception e1) { error_reason = "Impersonate user using SSPI : " + e1.Message; };
        return false;
      }
            
      IntPtr adminToken, adminTokenDup;
      int iid_Identity;
      //to make the objects = 0
      adminToken = new IntPtr(0); adminTokenDup = new IntPtr(0);
      adminToken = IntPtr.Zero; adminTokenDup = IntPtr.Zero;

      //----------------------------------------
      // STEP 1: login as the impersonating user
      //----------------------------------------
      try
      {
        // The local machine name is passed as the domain, and the network logon type gives a token
        // that DuplicateToken turns into an impersonation token next.
        if (!LogonUser(username
           , System.Net.Dns.GetHostName() 
           , RealPW(pw)
           , 3  // = LOGON32_LOGON_NETWORK
           , 0, // = LOGON32_PROVIDER_DEFAULT
           ref adminToken)
        )
        {
          error_reason = "User not valid (cannot obtain access handle for this user";
          return false;
        }
      }
      catch (Exception ea) { error_reason = "LogonUser : " + ea.Message; return false; };

      //----------------------------------------
      // STEP 2: admin token to dup token, by using impersonation
      //----------------------------------------
      try
      {
        // Level 2 asks for an impersonation token. On failure the logon token is closed here,
        // because the finally block below belongs only to the later try.
        if (!DuplicateToken(adminToken, 2, ref adminTokenDup))
        { CloseHandle(adminToken); error_reason = "Fails to Dup Token"; return false; }
      }
      catch (Exception eb) { error_reason = "Making token : " + eb.Message; CloseHandle(adminToken); return false; }

      //----------------------------------------
      // STEP 3: make an identity and impersonate it
      //----------------------------------------
      try
      { id = new IAServiceIdentity(username, pw); }
      catch (Exception ec) { error_reason = "Service Identity " + username + " : " + ec.Message; id = null; CloseHandle(adminToken); CloseHandle(adminTokenDup); return false; };
      try
      { id.wid = new WindowsIdentity(adminTokenDup); }
      catch (Exception ed) { error_reason = "Get Windows Identity " + username + " : " + ed.Message; id = null; CloseHandle(adminToken); CloseHandle(adminTokenDup); return false; }
      try
      {
        // The impersonation context is kept in id.wic so ResetUser can Undo exactly this
        // impersonation.
        id.wic = ((WindowsIdentity)id.wid).Impersonate();
        return true;
      }
      catch (Exception ee)
      {
        error_reason = "Impersonate " + username + " : " + ee.Message;
        id.wic = null;
        try
        {
          // Fallback when Impersonate throws: it impersonates the logon token directly. Because
          // wic stays null, ResetUser will use RevertToSelf instead of Undo.
          iid_Identity = ImpersonateLoggedOnUser(adminToken);
          if (iid_Identity == 0)
          {
            error_reason += "ImpersonateLoggedOnUser failed";
            id = null;
            return false;
          }
          else
          {
            // Success is reported, but error_reason still carries the Impersonate message plus
            // this note, so a non-null reason does not by itself mean failure.
            error_reason += "Set - Replace a process level token - privilege for SYSTEM";
            return true;
          }
        }
        catch (Exception ef) { error_reason = "ImpersonateLoggedOnUser : " + ef.Message; id = null; return false; }
      }
      finally { CloseHandle(adminToken); CloseHandle(adminTokenDup); }
    }

    /// <summary>
    /// Undoes whichever mechanism ChangeUser used, tested in the same order: server context first,
    /// then RevertToSelf when there is no stored impersonation context, else Undo on it.
    /// Exceptions, including a bad cast of _srv, end up in error_reason instead of propagating.
    /// </summary>
    public static void ResetUser(object _srv, IAServiceIdentity id, out string error_reason)
    {
      try
      {
        ServerContext si_srvcntx = (ServerContext)_srv;
        error_reason = null;
        if (si_srvcntx != null) { si_srvcntx.RevertImpersonation();}
        else if (id == null || id.wic==null)
        { RevertToSelf(); }
        else { ((WindowsImpersonationContext)id.wic).Undo(); }
      }
      catch (Exception e) { error_reason = "Fails to revert user " + e.Message; }
    }

    /// <summary>
    /// Reverts only a password-based change recorded in id and leaves srvcntx in place. After a
    /// context-based ChangeUser, id is null, so this does nothing; LogoutUser covers that case.
    /// </summary>
    public static void RevertUser(out string error_reason)
    {
      if (id != null)
      { ResetUser(null, id, out error_reason); id = null; }
      else error_reason = null;
    }

    /// <summary>
    /// Reverts through srvcntx if it is present, otherwise through id, then drops both so the next
    /// ChangeUser falls back to password logon.
    /// </summary>
    public static void LogoutUser(out string error_reason)
    {
      ResetUser(srvcntx, id, out error_reason);
      srvcntx = null;
      id = null;
    }


    public static byte[] GetTokenToSendToClient(
        //IN
        byte[] clientTok
    )
    {
      // Starts a new Negotiate server session from the client's first token and replaces any
      // earlier srvcntx; the returned token goes back to the client.
      ServerCredential cred = new ServerCredential(Microsoft.Samples.Security.SSPI.Credential.Package.Negotiate);
      srvcntx = new ServerContext(cred, clientTok);
      return srvcntx.Token;
    }

    public static byte[] AcceptClientResponse(
        //IN
        byte[] clientTok
    )
    {
      // srvcntx must already be set by GetTokenToSendToClient, or the call on the null context
      // throws.
      return AcceptClientResponse(srvcntx, clientTok);
    }

    public static byte[] ClientContextToken(
      out object aContext
    )
    {
      ClientCredential cc = new ClientCredential(Microsoft.Samples.Security.SSPI.Credential.Package.Negotiate);
      // Client side: the context is returned as an object for later AcceptServerResponse or
      // ClientResponseInitialize calls.
      ClientContext c = new ClientContext(cc, "", ClientContext.ContextAttributeFlags.None);
      aContext = c;
      return c.Token;
    }

    public static byte[] AcceptServerResponse(
      //IN
      object aContext,
      byte[] serverToken
    )
    {
      ClientContext cc = (ClientContext)aContext;
      // Feeds the same server token to Initialize while the context wants more processing and
      // returns the first non-null outgoing token; null means nothing more is sent.
      while (cc.ContinueProcessing)
      {
        cc.Initialize(serverToken);
        if (cc.Token != null)
          return cc.Token;
      }

      return null;
    }

    public static byte[] AcceptClientResponse(
      //IN
      object aContext,
      byte[] clientResponse
    )
    {
      ((ServerContext)aContext).Accept(clientResponse);
      return ((ServerContext)aContext).Token;
    }

    public static byte[] GetServerToken(
      //IN
      byte[] aRequest,
      //OUT
      out object aContext
    )
    {
      ServerCredential cred = new ServerCredential(Microsoft.Samples.Security.SSPI.Credential.Package.Negotiate);
      // Same as GetTokenToSendToClient, except the caller keeps the context and the static srvcntx
      // is left untouched.
      ServerContext s = new ServerContext(cred, aRequest);
      aContext = s;
      return s.Token;
    }

    public static byte[] GetImpersonatedClientToken(
      //IN
      object aContext,
      //OUT
      out object bContext
    )
    {
      ((ServerContext)aContext).ImpersonateClient();
      // The client credential is acquired while the thread impersonates the authenticated client;
      // RevertImpersonation undoes that impersonation afterwards.
      ClientCredential cc = new ClientCredential(Microsoft.Samples.Security.SSPI.Credential.Package.Negotiate);
      ClientContext c = new ClientContext(cc, "", ClientContext.ContextAttributeFlags.None);
      bContext = c;
      return c.Token;
    }

    public static byte[] ClientResponseInitialize(
      //IN
      object aContext,
      //IN
      byte[] aResponse
    )
    {
      ((ClientContext)aContext).Initialize(aResponse);
      return ((ClientContext)aContext).Token;
    }

    public static void RevertImpersonation(object aContext)
    {
      ((ServerContext)aContext).RevertImpersonation();
    }

    public static string RealPW(string pw)
    {
      // Returns the password unchanged; ChangeUser passes every password through here before
      // LogonUser.
      return pw;
    }
  }
}
