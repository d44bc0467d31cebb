/*
 * Lets the user view and edit one BISettings object through a tabbed user control. The constructor
 * places five child editors in panels made by the designer: two DiscountBands, two AnalysisCodes
 * and one SearchCategories. LoadSettings must be called before SaveSettings, because both rely on
 * the settings field, which starts as null. SetupDataSources reads a CyraliaData instance and
 * fills every combo box with strings. SetupDataBindings then ties each combo's SelectedItem to a
 * string property on the settings. Lists are filled before bindings are added, so a bound value
 * pushed into SelectedItem can be found among the items.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using System.Xml.Schema;
using System.Xml.Xsl;

namespace LorriNo
{
    public partial class BISettingsControl : UserControl
    {
        /// <summary>
        /// Month names in calendar order. The month combo puts a blank at index 0, so January sits
        /// at index 1. The bound CurrentMonth property receives the name text, not a number.
        /// </summary>
        readonly string[] _Months = new string[] { "January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December" };

        /// <summary>
        /// Stays null until LoadSettings runs. SaveSettings, SetupDataSources and SetupDataBindings
        /// all dereference it.
        /// </summary>
        private BISettings oBISettings = null;

        /// <summary>
        /// The child editors are created once per control and live across repeated LoadSettings
        /// calls. Each call only replaces their Settings and rebinds them.
        /// </summary>
        DiscountBands salesDiscountBands = new DiscountBands();
        DiscountBands purchaseDiscountBands = new DiscountBands();
        SearchCategories searchCategories = new SearchCategories();
        AnalysisCodes salesAnalysisCodes = new AnalysisCodes();
        AnalysisCodes purchaseAnalysisCodes = new AnalysisCodes();


        /// <summary>
        /// InitializeComponent must run first, because it creates the panels. Adding the child
        /// editors before it would dereference null panel fields.
        /// </summary>
        public BISettingsControl()
        {
            InitializeComponent();

            this.salesDiscountPanel.Controls.Add(this.salesDiscountBands);
            this.salesAnalysisCodesPanel.Controls.Add(this.salesAnalysisCodes);

            this.purchaseDiscountPanel.Controls.Add(this.purchaseDiscountBands);
            this.purchaseAnalysisCodesPanel.Controls.Add(this.purchaseAnalysisCodes);

            this.searchCategoriesPanel.Controls.Add(this.searchCategories);
        }

        /// <summary>
        /// Shares one settings object with every child control, then fills the lists from the
        /// CyraliaData read and binds each field to its property.
        /// </summary>
        public void LoadSettings(BISettings settings)
        {
            oBISettings = settings;

            this.salesAnalysisCodes.Settings = oBISettings;
            this.purchaseAnalysisCodes.Settings = oBISettings;

            this.salesDiscountBands.Settings = oBISettings;
            this.purchaseDiscountBands.Settings = oBISettings;

            this.searchCategories.Settings = oBISettings;

            // Data sources come before bindings, so each combo already holds its items when a
            // binding sets SelectedItem.
            SetupDataSources();
            SetupDataBindings();
        }

        /// <summary>
        /// Returns false and shows the validation message when ValidateSettings fails, and
        /// UpdateSettings is skipped in that case. Returns true only after UpdateSettings has run.
        /// The settings field must already be set by LoadSettings.
        /// </summary>
        public bool SaveSettings()
        {
            string error = "";
            bool ok = true;

            if (oBISettings.ValidateSettings(out error))
            {
                oBISettings.UpdateSettings();
            }
            else
            {
                MessageBox.Show(error, "Error");
                ok = false;
            }

            return ok;
        }


        /// <summary>
        /// Every list is cleared before it is filled, so calling LoadSettings again does not
        /// duplicate items. Most lists begin with an empty string, letting the user pick nothing.
        /// The two trading-period lists get no blank entry. This method also writes resolved or
        /// defaulted trading periods back to the settings.
        /// </summary>
        private void SetupDataSources()
        {
            this.curMonthComboBox.Items.Clear();
            this.curMonthComboBox.Items.Add("");
            for (int m = 0; m < _Months.Length; m++)
            {
                this.curMonthComboBox.Items.Add(_Months[m]);
            }


            // The loop runs y from -5 to 4. If today's year is Y, the items are blank, then Y-5
            // through Y+4: ten years, with the current year sixth after the blank.
            int year = DateTime.Today.Year;
            this.curYearComboBox.Items.Clear();
            this.curYearComboBox.Items.Add("");
            for (int y = -5; y < 5; y++)
            {
                this.curYearComboBox.Items.Add((year + y).ToString());
            }

            // GetData is called before any of d's collections are read below.
            CyraliaData d = new CyraliaData(oBISettings.CyraliaConnectionString);
            d.GetData();

            // Resolves a stored sales period ID into its period object, but only when an ID is
            // present and no object is attached yet. If the lookup returns null, the reference is
            // set to an empty string, and the default step further down then picks the first
            // available period.
            if (oBISettings.CurrentSalesTradingPeriodID != "" && oBISettings.CurrentSalesTradingPeriod == null)
            {
                oBISettings.CurrentSalesTradingPeriod = d.GetSLTradingPeriodbyID(oBISettings.CurrentSalesTradingPeriodID);
                if (oBISettings.CurrentSalesTradingPeriod == null)
                {
                    oBISettings.CurrentSalesTradingPeriodReference = "";
                }
                else
                {
                    oBISettings.CurrentSalesTradingPeriodReference = oBISettings.CurrentSalesTradingPeriod.ToString();
                }
            }

            // Same resolution as for sales, using the purchase lookup on the stored purchase
            // period ID.
            if (oBISettings.CurrentPurchaseTradingPeriodID != "" && oBISettings.CurrentPurchaseTradingPeriod == null)
            {
                oBISettings.CurrentPurchaseTradingPeriod = d.GetPLTradingPeriodbyID(oBISettings.CurrentPurchaseTradingPeriodID);
                if (oBISettings.CurrentPurchaseTradingPeriod == null)
                {
                    oBISettings.CurrentPurchaseTradingPeriodReference = "";
                }
                else
                {
                    oBISettings.CurrentPurchaseTradingPeriodReference = oBISettings.CurrentPurchaseTradingPeriod.ToString();
                }
            }



            this.finPerComboBox.Items.Clear();
            this.finPerComboBox.Items.Add("");
            for (int p = 0; p < d.Periods.Count; p++)
            {
                this.finPerComboBox.Items.Add(d.Periods[p].ToString());
            }

            this.finYearComboBox.Items.Clear();
            this.finYearComboBox.Items.Add("");
            for (int y = 0; y < d.FinYears.Count; y++)
            {
                this.finYearComboBox.Items.Add(d.FinYears[y].ToString());
            }

            this.salesAnalysisCodes.SetDataSource(d.SalesAnalysisCodes);
            this.purchaseAnalysisCodes.SetDataSource(d.PurchaseAnalysisCodes);
            this.searchCategories.SetDataSource(d.SearchCategories);

            this.bSComboBox.Items.Clear();
            this.bSComboBox.Items.Add("");
            for (int b = 0; b < d.BSLayouts.Count; b++)
            {
                this.bSComboBox.Items.Add(d.BSLayouts[b].ToString());
            }

            this.pLComboBox.Items.Clear();
            this.pLComboBox.Items.Add("");
            for (int p = 0; p < d.PLLayouts.Count; p++)
            {
                this.pLComboBox.Items.Add(d.PLLayouts[p].ToString());
            }

            // With at least one sales period, the combo is enabled and filled with no blank. If
            // the reference is still empty, the first period becomes both the current object and
            // the reference text, and index 0 is selected. Otherwise the resolved reference is
            // left to the binding to select.
            if (d.SalesTradingPeriods.Count > 0)
            {
                this.salesTradingComboBox.Enabled = true;
                this.salesTradingComboBox.Items.Clear();
                for (int s = 0; s < d.SalesTradingPeriods.Count; s++)
                {
                    this.salesTradingComboBox.Items.Add(d.SalesTradingPeriods[s].ToString());
                }

                if (string.IsNullOrEmpty(oBISettings.CurrentSalesTradingPeriodReference))
                {
                    oBISettings.CurrentSalesTradingPeriod = (AnalysisTradingPeriod)d.SalesTradingPeriods[0];
                    oBISettings.CurrentSalesTradingPeriodReference = d.SalesTradingPeriods[0].ToString();
                    this.salesTradingComboBox.SelectedIndex = 0;
                }

                oBISettings.SalesTradingPeriods = d.SalesTradingPeriods;
            }
            else
            {
                this.salesTradingComboBox.Text = "";
                oBISettings.CurrentSalesTradingPeriod = null;
                oBISettings.SalesTradingPeriods = null;
                this.salesTradingComboBox.Items.Clear();
                this.salesTradingComboBox.Enabled = false;
            }
           


            // Mirrors the sales branch for purchase periods, including the default to the first
            // period when the reference is empty.
            if (d.PurchaseTradingPeriods.Count > 0)
            {
                this.purchaseTradingComboBox.Enabled = true;
                this.purchaseTradingComboBox.Items.Clear();
                for (int p = 0; p < d.PurchaseTradingPeriods.Count; p++)
                {
                    this.purchaseTradingComboBox.Items.Add(d.PurchaseTradingPeriods[p].ToString());
                }

                if (string.IsNullOrEmpty(oBISettings.CurrentPurchaseTradingPeriodReference))
                {
                    oBISettings.CurrentPurchaseTradingPeriod = (AnalysisTradingPeriod)d.PurchaseTradingPeriods[0];
                    oBISettings.CurrentPurchaseTradingPeriodReference = d.PurchaseTradingPeriods[0].ToString();
                    this.purchaseTradingComboBox.SelectedIndex = 0;
                }

                oBISettings.PurchaseTradingPeriods = d.PurchaseTradingPeriods;
            }
            else
            {

                this.purchaseTradingComboBox.Text = "";
                oBISettings.CurrentPurchaseTradingPeriod = null;
                oBISettings.PurchaseTradingPeriods = null;
                this.purchaseTradingComboBox.Items.Clear();
                this.purchaseTradingComboBox.Enabled = false;

            }
            
        }

        /// <summary>
        /// WinForms throws when a second binding is added to the same control property. Each
        /// existing SelectedItem binding is therefore removed first, which lets LoadSettings run
        /// again, even with a different settings object.
        /// </summary>
        private void SetupDataBindings()
        {
            // Indexing DataBindings by property name yields null when no such binding exists, so
            // the first load skips the Remove.
            if (this.finPerComboBox.DataBindings["SelectedItem"] != null)
            {
                this.finPerComboBox.DataBindings.Remove(this.finPerComboBox.DataBindings["SelectedItem"]);
            }
            this.finPerComboBox.DataBindings.Add("SelectedItem", oBISettings, "CurrentFinancialPeriod");

            if (this.finYearComboBox.DataBindings["SelectedItem"] != null)
            {
                this.finYearComboBox.DataBindings.Remove(this.finYearComboBox.DataBindings["SelectedItem"]);
            }
            this.finYearComboBox.DataBindings.Add("SelectedItem", oBISettings, "CurrentFinancialYear");

            if (this.curMonthComboBox.DataBindings["SelectedItem"] != null)
            {
                this.curMonthComboBox.DataBindings.Remove(this.curMonthComboBox.DataBindings["SelectedItem"]);
            }
            this.curMonthComboBox.DataBindings.Add("SelectedItem", oBISettings, "CurrentMonth");

            if (this.curYearComboBox.DataBindings["SelectedItem"] != null)
            {
                this.curYearComboBox.DataBindings.Remove(this.curYearComboBox.DataBindings["SelectedItem"]);
            }
            this.curYearComboBox.DataBindings.Add("SelectedItem", oBISettings, "CurrentYear");


            if (this.bSComboBox.DataBindings["SelectedItem"] != null)
            {
                this.bSComboBox.DataBindings.Remove(this.bSComboBox.DataBindings["SelectedItem"]);
            }
            this.bSComboBox.DataBindings.Add("SelectedItem", oBISettings, "DefaultBalanceSheetLayout");

            if (this.pLComboBox.DataBindings["SelectedItem"] != null)
            {
                this.pLComboBox.DataBindings.Remove(this.pLComboBox.DataBindings["SelectedItem"]);
            }
            this.pLComboBox.DataBindings.Add("SelectedItem", oBISettings, "DefaultProfitandLossLayout");

            if (this.salesTradingComboBox.DataBindings["SelectedItem"] != null)
            {
                this.salesTradingComboBox.DataBindings.Remove(this.salesTradingComboBox.DataBindings["SelectedItem"]);
            }
            // The trading combos hold ToString text, so they bind to the reference strings. The
            // period objects themselves are not bound here.
            this.salesTradingComboBox.DataBindings.Add("SelectedItem", oBISettings, "CurrentSalesTradingPeriodReference");


            if (this.purchaseTradingComboBox.DataBindings["SelectedItem"] != null)
            {
                this.purchaseTradingComboBox.DataBindings.Remove(this.purchaseTradingComboBox.DataBindings["SelectedItem"]);
            }
            this.purchaseTradingComboBox.DataBindings.Add("SelectedItem", oBISettings, "CurrentPurchaseTradingPeriodReference");



            // Each child editor binds its own fields to the settings property named here. The
            // names are plain strings, so renaming a BISettings property means updating them here
            // too.
            this.salesAnalysisCodes.SetAnalysisCode1Binding("SalesAnalysisCode1");
            this.salesAnalysisCodes.SetAnalysisCode2Binding("SalesAnalysisCode2");
            this.salesAnalysisCodes.SetAnalysisCode3Binding("SalesAnalysisCode3");
            this.salesAnalysisCodes.SetAnalysisCode4Binding("SalesAnalysisCode4");
            this.salesAnalysisCodes.SetAnalysisCode5Binding("SalesAnalysisCode5");

            // Ten search-category properties are bound, numbered 1 to 10 in order.
            this.searchCategories.SetSearchCategory1Binding("SearchCategory1");
            this.searchCategories.SetSearchCategory2Binding("SearchCategory2");
            this.searchCategories.SetSearchCategory3Binding("SearchCategory3");
            this.searchCategories.SetSearchCategory4Binding("SearchCategory4");
            this.searchCategories.SetSearchCategory5Binding("SearchCategory5");
            this.searchCategories.SetSearchCategory6Binding("SearchCategory6");
            this.searchCategories.SetSearchCategory7Binding("SearchCategory7");
            this.searchCategories.SetSearchCategory8Binding("SearchCategory8");
            this.searchCategories.SetSearchCategory9Binding("SearchCategory9");
            this.searchCategories.SetSearchCategory10Binding("SearchCategory10");           

            this.purchaseAnalysisCodes.SetAnalysisCode1Binding("PurchaseAnalysisCode1");
            this.purchaseAnalysisCodes.SetAnalysisCode2Binding("PurchaseAnalysisCode2");
            this.purchaseAnalysisCodes.SetAnalysisCode3Binding("PurchaseAnalysisCode3");
            this.purchaseAnalysisCodes.SetAnalysisCode4Binding("PurchaseAnalysisCode4");
            this.purchaseAnalysisCodes.SetAnalysisCode5Binding("PurchaseAnalysisCode5");

            // Each side has six discount bands, compared with five analysis codes, and each band
            // is bound to the matching numbered property.
            this.salesDiscountBands.SetDiscountBand1Binding("SalesDiscountBand1");
            this.salesDiscountBands.SetDiscountBand2Binding("SalesDiscountBand2");
            this.salesDiscountBands.SetDiscountBand3Binding("SalesDiscountBand3");
            this.salesDiscountBands.SetDiscountBand4Binding("SalesDiscountBand4");
            this.salesDiscountBands.SetDiscountBand5Binding("SalesDiscountBand5");
            this.salesDiscountBands.SetDiscountBand6Binding("SalesDiscountBand6");

            this.purchaseDiscountBands.SetDiscountBand1Binding("PurchaseDiscountBand1");
            this.purchaseDiscountBands.SetDiscountBand2Binding("PurchaseDiscountBand2");
            this.purchaseDiscountBands.SetDiscountBand3Binding("PurchaseDiscountBand3");
            this.purchaseDiscountBands.SetDiscountBand4Binding("PurchaseDiscountBand4");
            this.purchaseDiscountBands.SetDiscountBand5Binding("PurchaseDiscountBand5");
            this.purchaseDiscountBands.SetDiscountBand6Binding("PurchaseDiscountBand6");
        }
    }


}
