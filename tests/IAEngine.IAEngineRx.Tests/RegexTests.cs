using IAEngine.IAEngineRx;
using System.Text.RegularExpressions;
using Xunit;

namespace IAEngine.IAEngineRx.Tests
{
    public class RegexTests
    {
        [Fact]
        public void ServiceUrlClassifiersMatchTheirProtocols()
        {
            Assert.True(new IATcpRx().IsMatch("tcp://127.0.0.1:8085/IAEngineServer"));
            Assert.False(new IATcpRx().IsMatch("http://127.0.0.1/IAEngineServer"));
            Assert.True(new IAHttpRx().IsMatch("http://127.0.0.1/IAWebServices.asmx"));
            Match port = new IAPortRx().Match("tcp://127.0.0.1:8085/x");
            Assert.True(port.Success);
            Assert.Equal("8085", port.Groups[2].Value);
        }

        [Fact]
        public void CodeMarkersCaptureTheirNumber()
        {
            Assert.Equal("42", new IAGotoCodeRx().Match("abc --CODE--42-- def").Groups[1].Value);
            Assert.Equal("7", new IAHereCodeRx().Match("--DUMP--7--").Groups[1].Value);
        }

        [Fact]
        public void MemberNamePartsAreSplitOnBrackets()
        {
            MatchCollection parts = new IAParseNameRx().Matches("[Time].[2024].[Q1]");
            Assert.Equal(3, parts.Count);
            Assert.Equal("2024", parts[1].Groups[1].Value);
            Assert.Equal("[Time].[2024]", new IAEnclBrktRx().Match("x [Time].[2024] y").Groups[1].Value);
            Assert.Equal("{[A],[B]}", new IAEnclCurlRx().Match("SELECT {[A],[B]} ON 0").Groups[1].Value);
        }
    }
}
