using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace IAForms.Tests
{
    public class IAFormsTests
    {
        private const string FormsKey = @"Software\BridaTix\Excel Edition\4.0\Forms";

        [Fact]
        public void AFormGetsBackTheSizeAndPlaceItWasSavedWith()
        {
            IAForms forms = new IAForms();
            using (Form first = new Form())
            {
                first.Name = "frmSaved";
                forms.setUpForm(first, "Saved", true);
                Assert.True(first.HelpButton);
                Assert.True(first.TopMost);
                Assert.Equal(FormBorderStyle.Sizable, first.FormBorderStyle);
                first.Show();
                first.SetBounds(40, 50, 320, 240);
                forms.saveForm(first);
            }
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(FormsKey))
                Assert.Equal(40, key.GetValue("frmSaved_Left"));

            using (Form second = new Form())
            {
                second.Name = "frmSaved";
                Assert.True(forms.loadFormSizeAndPos(second, true));
                Assert.Equal(new Rectangle(40, 50, 320, 240), second.Bounds);
            }
            Registry.CurrentUser.OpenSubKey(FormsKey, true).DeleteValue("frmSaved_Left");
            Assert.NotNull(forms.formIcon());
        }

        [Fact]
        public void ContextHelpShowsTheLinesOfTheControlsEntry()
        {
            // cHelp.txt ships beside the library; the installed-product setting points there.
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\BridaTix\Excel Edition\4.0"))
                key.SetValue("InstalledProduct", AppDomain.CurrentDomain.BaseDirectory);

            IAForms forms = new IAForms();
            using (Form form = new Form())
            {
                TextBox value = new TextBox();
                value.Name = "edtPropVal";
                form.Name = "frmPropSel";
                form.Controls.Add(value);
                forms.setUpForm(form, "Find", false);
                form.Show();

                typeof(Control).GetMethod("OnHelpRequested", BindingFlags.Instance | BindingFlags.NonPublic)
                    .Invoke(value, new object[] { new HelpEventArgs(new Point(30, 40)) });

                Form popup = Application.OpenForms.Cast<Form>().Last();
                Assert.Equal(new Point(30, 40), popup.Location);
                Assert.Equal("The value to look for.\nUse * as a wildcard.", popup.Controls.OfType<Label>().Single().Text);

                form.Activate();
                form.Focus();
                Application.DoEvents();
            }
        }
    }
}
