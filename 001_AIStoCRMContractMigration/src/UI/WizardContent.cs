/*
 * Base wizard page: a transparent user control with a fixed size and a wallpaper background. Its
 * virtual properties tell the hosting wizard the page title, which buttons are enabled, and which
 * pages come next and before. Subclasses override these properties. The defaults give placeholder
 * text, all buttons disabled and null for both neighbouring pages.
 */
using System.Windows.Forms;
using System.Drawing;
using AIStoCRMContractMigration.Properties;
using AIStoCRMContractMigration.Framework;

namespace AIStoCRMContractMigration.UI
{
    /// <summary> 
    /// Wizard Page Base Class
    /// </summary>
    public class WizardContent : UserControl
    {
        #region Properties
        protected virtual string Title
        {
            get { return "<TITLE_GOES_HERE>"; }
        }
        protected virtual string Subtitle
        {
            get { return "<SUBTITLE_GOES_HERE>"; }
        }
        public virtual bool BackButtonEnabled
        {
            get { return false; }
        }
        public virtual bool NextButtonEnabled
        {
            get { return false; }
        }
        public virtual bool CancelButtonEnabled
        {
            get { return false; }
        }
        public virtual WizardContent NextWizardContent
        {
            get { return null; }
        }
        public virtual WizardContent BackWizardContent
        {
            get { return null; }
        }
        #endregion

        #region Constructor
        /// <summary>
        /// Chains to the main constructor with a null wizard, so pages built this way have no host
        /// reference.
        /// </summary>
        public WizardContent() : this(null)
        {
        }
        public WizardContent(IWizard wizard) : base()
        {
            _wizard = wizard;
            this.Size = new Size(492, 312);
            this.BackColor = Color.Transparent;
            this.BackgroundImage = Resources.Wallpaper;
        }
        #endregion

        #region Member Variables
        /// <summary>
        /// Set only in the constructor. It is null when the parameterless constructor was used.
        /// </summary>
        protected IWizard _wizard;
        #endregion
    }
}
