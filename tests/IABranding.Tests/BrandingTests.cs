using System.Drawing;
using System.IO;
using Xunit;

namespace IABranding.Tests
{
    public class BrandingTests
    {
        [Fact]
        public void TheLibraryHoldsTheFormIconItNames()
        {
            Assert.Equal("IABranding", typeof(IABranding).Assembly.GetName().Name);
            using (Stream stream = typeof(IABranding).Assembly.GetManifestResourceStream("IABranding.Images.FormIcon.ico"))
            using (Icon icon = new Icon(stream))
            {
                Assert.Equal(16, icon.Width);
            }
        }
    }
}
