using Xunit;

namespace ValmeVex.Branding.Tests
{
    public class BrandingManagerTests
    {
        [Fact]
        public void BrandingIsReadFromTheIABrandingLibrary()
        {
            Assert.Equal("Contoso BI For Contoso 200", BrandingManager.IAProductName);
            Assert.Equal("Contoso &BI", BrandingManager.mainMenu);
            Assert.Equal("Contoso BI Rows and Columns", BrandingManager.rowColToolbar);
            Assert.Equal("", BrandingManager.helpUser);
            Assert.False(BrandingManager.menus);
            Assert.NotNull(BrandingManager.GetBrandingAssembly().GetManifestResourceStream("IABranding.Images.FormIcon.ico"));
        }
    }
}
