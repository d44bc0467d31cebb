using System;
using System.Threading;
using IASecurityBridge;
using IAServiceCore;
using Xunit;

namespace IASecurityBridge.Tests
{
    public class IASecurityTests
    {
        [Fact]
        public void TokenExchangeLetsTheServerImpersonateAndRevertTheClient()
        {
            byte[] request = IASecurity.ClientContextToken(out object client);
            byte[] challenge = IASecurity.GetServerToken(request, out object server);
            byte[] response = IASecurity.AcceptServerResponse(client, challenge);
            Assert.NotNull(response);
            IASecurity.AcceptClientResponse(server, response);

            var before = Thread.CurrentPrincipal;
            Assert.True(IASecurity.ChangeUser("ignored", "ignored", server, out IAServiceIdentity id, out string error));
            Assert.Null(error);
            Assert.Equal(Environment.UserName, Thread.CurrentPrincipal.Identity.Name);

            IASecurity.ResetUser(server, id, out error);
            Assert.Null(error);
            Assert.Same(before, Thread.CurrentPrincipal);
        }

        [Fact]
        public void ServerContextWithoutTheClientResponseFailsWithAReason()
        {
            IASecurity.GetServerToken(IASecurity.ClientContextToken(out object client), out object server);
            Assert.False(IASecurity.ChangeUser("u", "p", server, out IAServiceIdentity id, out string error));
            Assert.StartsWith("Impersonate user using SSPI : ", error);
        }

        [Fact]
        public void LogonWithoutSspiFailsThroughItsCatchOnThisMachine()
        {
            Assert.False(IASecurity.ChangeUser("nobody", "pw", null, out IAServiceIdentity id, out string error));
            Assert.Null(id);
            Assert.StartsWith("LogonUser : ", error);
        }

        [Fact]
        public void ServiceIdentityDecryptsASecretPassword()
        {
            var id = new IAServiceIdentity("u", IASecret.Encrypt("pa55 wörd"));
            Assert.NotEqual("pa55 wörd", id.pw);
            Assert.Equal("pa55 wörd", id.RealPW);
        }
    }
}
