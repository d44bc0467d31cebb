using System;
using Sage.Web.Services.DataObjects;
using Xunit;

namespace Sage.Web.Services.BusinessLogic.Tests
{
    public class SessionTests : ErpTestBase
    {
        [Fact]
        public void ConnectKeepsOneSessionPerWebSessionAndDisconnectEndsIt()
        {
            string sessionID = Guid.NewGuid().ToString();
            CyraliaSessionContext context = CyraliaIntegrator.Instance.Connect("manager", "", "demo", sessionID);
            Assert.Equal("demo", context.CompanyName);
            Assert.True(context.SessionHandle > 0);

            CyraliaIntegrator.Instance.ResetSessionContext(context, sessionID);
            Assert.Same(context, CyraliaIntegrator.Instance.Connect("manager", "", "demo", sessionID));

            Assert.Throws<Exception>(() => CyraliaIntegrator.Instance.Disconnect(sessionID));
            CyraliaIntegrator.Instance.ResetSessionContext(context, sessionID);
            CyraliaIntegrator.Instance.Disconnect(sessionID);
            Assert.NotSame(context, CyraliaIntegrator.Instance.Connect("manager", "", "demo", sessionID));

            Exception error = Assert.Throws<Exception>(() => CyraliaIntegrator.Instance.Connect("manager", "", "Other", Guid.NewGuid().ToString()));
            Assert.Contains("was not found", error.Message);
        }

        [Fact]
        public void ASecondConnectWhileTheSessionsContextIsBusyGetsAContextOfItsOwn()
        {
            string sessionID = Guid.NewGuid().ToString();
            CyraliaSessionContext busy = CyraliaIntegrator.Instance.Connect("manager", "", "demo", sessionID);
            CyraliaSessionContext second = CyraliaIntegrator.Instance.Connect("manager", "", "demo", sessionID);
            Assert.NotSame(busy, second);
            Assert.Equal("demo", second.CompanyName);

            CyraliaIntegrator.Instance.ResetSessionContext(busy, sessionID);
            CyraliaIntegrator.Instance.ResetSessionContext(second, sessionID);
            CyraliaIntegrator.Instance.Disconnect(sessionID);
        }
    }
}
