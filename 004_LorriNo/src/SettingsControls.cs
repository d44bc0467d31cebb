using System.Collections;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;

namespace LorriNo
{
    /// <summary>
    /// A column of labelled fields, each bound on request to one BISettings property of the
    /// shared Settings object, the same way BISettingsControl binds its own fields.
    /// </summary>
    public class SettingsFieldList : UserControl
    {
        protected readonly Control[] fields;
        private readonly string boundProperty;

        protected SettingsFieldList(string caption, int count, bool lists)
        {
            fields = new Control[count];
            boundProperty = lists ? "SelectedItem" : "Text";
            for (int i = 0; i < count; i++)
            {
                this.Controls.Add(new Label { Text = caption + " " + (i + 1), Location = new Point(3, 6 + i * 28), AutoSize = true });
                fields[i] = lists ? (Control)new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList } : new TextBox();
                fields[i].Location = new Point(110, 3 + i * 28);
                fields[i].Size = new Size(135, 21);
                this.Controls.Add(fields[i]);
            }
            this.Size = new Size(250, 6 + count * 28);
        }

        public BISettings Settings { get; set; }

        /// <summary>Fills every list with a blank entry followed by the given names.</summary>
        public void SetDataSource(ArrayList names)
        {
            foreach (ComboBox comboBox in fields.OfType<ComboBox>())
            {
                comboBox.Items.Clear();
                comboBox.Items.Add("");
                foreach (object name in names)
                    comboBox.Items.Add(name.ToString());
            }
        }

        protected void SetBinding(int index, string propertyName)
        {
            Control field = fields[index];
            if (field.DataBindings[boundProperty] != null)
            {
                field.DataBindings.Remove(field.DataBindings[boundProperty]);
            }
            field.DataBindings.Add(boundProperty, Settings, propertyName);
        }
    }

    /// <summary>Six discount band upper values.</summary>
    public class DiscountBands : SettingsFieldList
    {
        public DiscountBands() : base("Discount Band", 6, false) { }

        public void SetDiscountBand1Binding(string propertyName) { SetBinding(0, propertyName); }
        public void SetDiscountBand2Binding(string propertyName) { SetBinding(1, propertyName); }
        public void SetDiscountBand3Binding(string propertyName) { SetBinding(2, propertyName); }
        public void SetDiscountBand4Binding(string propertyName) { SetBinding(3, propertyName); }
        public void SetDiscountBand5Binding(string propertyName) { SetBinding(4, propertyName); }
        public void SetDiscountBand6Binding(string propertyName) { SetBinding(5, propertyName); }
    }

    /// <summary>Five analysis codes, each picked from the ERP's analysis headings.</summary>
    public class AnalysisCodes : SettingsFieldList
    {
        public AnalysisCodes() : base("Analysis Code", 5, true) { }

        public void SetAnalysisCode1Binding(string propertyName) { SetBinding(0, propertyName); }
        public void SetAnalysisCode2Binding(string propertyName) { SetBinding(1, propertyName); }
        public void SetAnalysisCode3Binding(string propertyName) { SetBinding(2, propertyName); }
        public void SetAnalysisCode4Binding(string propertyName) { SetBinding(3, propertyName); }
        public void SetAnalysisCode5Binding(string propertyName) { SetBinding(4, propertyName); }
    }

    /// <summary>Ten search categories, each picked from the ERP's search categories.</summary>
    public class SearchCategories : SettingsFieldList
    {
        public SearchCategories() : base("Search Category", 10, true) { }

        public void SetSearchCategory1Binding(string propertyName) { SetBinding(0, propertyName); }
        public void SetSearchCategory2Binding(string propertyName) { SetBinding(1, propertyName); }
        public void SetSearchCategory3Binding(string propertyName) { SetBinding(2, propertyName); }
        public void SetSearchCategory4Binding(string propertyName) { SetBinding(3, propertyName); }
        public void SetSearchCategory5Binding(string propertyName) { SetBinding(4, propertyName); }
        public void SetSearchCategory6Binding(string propertyName) { SetBinding(5, propertyName); }
        public void SetSearchCategory7Binding(string propertyName) { SetBinding(6, propertyName); }
        public void SetSearchCategory8Binding(string propertyName) { SetBinding(7, propertyName); }
        public void SetSearchCategory9Binding(string propertyName) { SetBinding(8, propertyName); }
        public void SetSearchCategory10Binding(string propertyName) { SetBinding(9, propertyName); }
    }
}
