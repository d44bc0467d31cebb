/*
 * A property page for setting up the payment gateway vendor. It stores the vendor name, the admin
 * password and the account state in a ProtxPaymentProviderParameters, and exchanges that object
 * with the host as XML through GetParameters and SetParameters. Two buttons walk the account from
 * none, to test, to live. The test button creates a user through ProtxPaymentProviderPlugin. The
 * live button first runs a small payment and refund against the test service, and only after both
 * succeed does it create the live user. Each edit or state change calls the host's dirty callback.
 */
using System.Windows.Forms;
using System.Drawing;
namespace Sage.MMSAdmin.OnlinePayment.Protx
{
    using System;
    using System.ComponentModel;
    using Sage.MMSAdmin.Extensibility;
    using Sage.MMSAdmin.Util;
    using System.Diagnostics;
    using Sage.Web.Services.CardProcessing.Common;

    public class ProtxPaymentProviderForm : BasePropertyForm
    {
        /// <summary>
        /// Stays null when the parameterless constructor is used, which is why every call to it is
        /// guarded.
        /// </summary>
        private PageIsDirtyCallback _callback;
        private GroupBox groupBox1;
        private TextBox txtVendorName;
        private Label label1;
        private Button btnLiveAccount;
        private Button btnTestAccount;
        private TextBox txtLivePassword;
        private Label label3;
        /// <summary>
        /// The single working copy of the settings. SetParameters replaces it, and the button
        /// handlers and GetParameters change it in place, so account changes reach the host only
        /// through the next GetParameters.
        /// </summary>
        private ProtxPaymentProviderParameters _prtxParameters = new ProtxPaymentProviderParameters();

        /// <summary>
        /// Initializes a new instance of the <see cref="ProtxPaymentProviderForm"/> class.
        /// </summary>
        public ProtxPaymentProviderForm()
        {
            InitializeComponent();
        }
        public ProtxPaymentProviderForm(PageIsDirtyCallback callback)
        {
            InitializeComponent();
            _callback = callback;
        }

        /// <summary>
        /// Gets the parameters.
        /// </summary>
        public override string GetParameters()
        {
            // With an empty vendor name, GetParameters returns "" and neither updates nor
            // serializes the stored settings. An empty password box leaves the stored
            // AdminPassword as it was, so a password loaded earlier is kept.
            if (txtVendorName.Text == string.Empty)
            {
                return string.Empty;
            }
            _prtxParameters.ProtxVendorName = txtVendorName.Text;
            if (!string.IsNullOrEmpty(txtLivePassword.Text))
            {
               _prtxParameters.AdminPassword = txtLivePassword.Text;
            }
            return SerializationHelper.Serialize(_prtxParameters);
        }

        /// <summary>
        /// Sets the parameters.
        /// </summary>
        /// <param name="strXml">The STR XML.</param>
        public override void SetParameters(string strXml)
        {
            _prtxParameters = SerializationHelper.Deserialize<ProtxPaymentProviderParameters>(strXml);
            txtVendorName.Text = _prtxParameters.ProtxVendorName;

            // A red box marks a missing admin password. The box's TextChanged handler sets it back
            // to the normal window colour on the first edit.
            if (string.IsNullOrEmpty(_prtxParameters.AdminPassword))
            {
                txtLivePassword.BackColor = Color.Red;
            }
            
            // NoAccount enables only the test button, and TestAccount enables only the live
            // button. Any other status, such as LiveAccount, disables both, so the account can
            // only move forward.
            if (_prtxParameters.AccountStatus == ProtxAccountStatus.NoAccount)
            {
                btnTestAccount.Enabled = true;
                btnLiveAccount.Enabled = false;
            }
            else if (_prtxParameters.AccountStatus == ProtxAccountStatus.TestAccount)
            {
                btnLiveAccount.Enabled = true;
                btnTestAccount.Enabled = false;
            }
            else
            {
                btnLiveAccount.Enabled = false;
                btnTestAccount.Enabled = false;
            }
        }

        private void txtVendorName_TextChanged(object sender, EventArgs e)
        {
            if (_callback != null)
                _callback.Invoke();
        }

        private void txtLivePassword_TextChanged(object sender, EventArgs e)
        {
            txtLivePassword.BackColor = SystemColors.Window;

            if (_callback != null)
                _callback.Invoke();
        }

        private void SetButtons()
        {
        }

        /// <summary>
        /// Guid.ToString() gives 36 characters, including four hyphens. Removing the hyphens leaves
        /// 32 hex characters.
        /// </summary>
        private string GeneratePassword()
        {
            return GetNormalisedGuid();
        }

        private string GetNormalisedGuid()
        {
            return Guid.NewGuid().ToString().Replace("-", "");
        }

        /// <summary>
        /// Builds "S", then the 13-character local time stamp in yyMMddHHmmssf form, then the first
        /// 6 hex characters of a new GUID. The result is 20 characters, for example S +
        /// 2401021530451 + 6 hex digits.
        /// </summary>
        private string GenerateCyraliaProtxUserName()
        {
            string strTodaysDateTime = DateTime.Now.ToString("yyMMddHHmmssf");
            string strGuid = GetNormalisedGuid();
            int cchPartOfGUIDToUse = 6;
            return string.Format("S{0}{1}", strTodaysDateTime, strGuid.Substring(0, cchPartOfGUIDToUse));
        }

        /// <summary>
        /// The generated credentials are written to the settings only after CreateUser succeeds.
        /// The live step later reuses these same credentials.
        /// </summary>
        private void btnTestAccount_Click(object sender, EventArgs e)
        {
            string strVendorName = txtVendorName.Text;
            string strPassword = GeneratePassword();
            string strUsername = GenerateCyraliaProtxUserName();
            bool didSucceed = CreateUser(strUsername, strPassword, ProtxAccountStatus.TestAccount);
            if (didSucceed)
            {
                this._prtxParameters.AccountStatus = ProtxAccountStatus.TestAccount;
                this._prtxParameters.AccountUserName = strUsername;
                this._prtxParameters.AccountUserPassword = strPassword;
                this.btnLiveAccount.Enabled = true;
                this.btnTestAccount.Enabled = false;

                if (_callback != null)
                    _callback.Invoke();
            }
        }

        /// <summary>
        /// The password box takes priority over the stored admin password. The vendor name is used
        /// as both the admin user and the vendor. LiveAccount is true only for LiveAccount status.
        /// Every failure shows a message box and returns false: a reported error falls back to a
        /// generic text when it has no message, and an exception is also traced.
        /// </summary>
        private bool CreateUser(string username, string password, ProtxAccountStatus status)
        {
            try
            {
               ProtxPaymentProviderPlugin provider = new ProtxPaymentProviderPlugin();
               provider.AdminPassword = string.IsNullOrEmpty(this.txtLivePassword.Text)?
                   _prtxParameters.AdminPassword : this.txtLivePassword.Text;
               provider.AdminUser = txtVendorName.Text;
               provider.VendorName = txtVendorName.Text;
               provider.LiveAccount = status == ProtxAccountStatus.LiveAccount;

               ResponseDetail detail = provider.CreateFullRightsUser(username, password);
                if (detail.HasErrorOccurred)
                {
                    if(string.IsNullOrEmpty(detail.ErrorMessage))
                        MessageBox.Show(this, txtRes.AddUserFailed, txtRes.ErrorFromProtx, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    else
                        MessageBox.Show(this, detail.ErrorMessage, txtRes.ErrorFromProtx, MessageBoxButtons.OK, MessageBoxIcon.Error);

                    return false;
                }
                else
                {
                    MessageBox.Show(this, txtRes.AddUserOK, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return true;
                }
            }
            catch(Exception ex)
            {
                Trace.WriteLine(ex.ToString());
                MessageBox.Show(this, txtRes.AddUserFailed, txtRes.ErrorFromProtx, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return false;
        }

        /// <summary>
        /// The return value of GetParameters is discarded; the call is made only so that the vendor
        /// name and password from the text boxes are copied into _prtxParameters. The test
        /// account's credentials are then used with LiveAccount set to false to send a payment of 1
        /// GBP with fixed card details.
        /// </summary>
        private void btnLiveAccount_Click(object sender, EventArgs e)
        {
            try
            {
                
                ProtxPaymentProviderPlugin provider = new ProtxPaymentProviderPlugin();
                GetParameters();
                provider.AdminPassword = this._prtxParameters.AccountUserPassword;
                provider.AdminUser = this._prtxParameters.AccountUserName;
                provider.LiveAccount = false;
                provider.VendorName = this._prtxParameters.ProtxVendorName;
                URLResponseDetail response = provider.GetURLByTransactionType("PAYMENT");

                CardProcessingRequest request = new CardProcessingRequest();
                request.Amount = 1;
                request.TransactionID = Guid.NewGuid().ToString();
                request.TransactionType = CardTransactionTypeEnum.Payment;
                request.CardType = "MC";
                request.CardNumber = "5404000000000001";
                request.CardHolder = "MC";
                request.Currency = "GBP";
                request.CV2 = "123";
                request.BillingAddress = "88";
                request.BillingPostCode = "412";
                request.Vendor = this._prtxParameters.ProtxVendorName;
                request.Description = "test";
                request.StartDate = DateTime.Now.AddYears(-1); 
                request.ExpiryDate = DateTime.Now.AddYears(1);
                ProtxCardProcessor processor = new ProtxCardProcessor();
                // The first URL returned for PAYMENT is used. An empty list throws here, and the
                // catch below handles it.
                processor.ServiceURL = response.VendorURLs[0].ServiceURL;
                CardProcessingResponse cardProcessResponse = processor.Send(request);
                // Any non-zero ErrorCode, meaning a value set by the error mapping, shows the
                // gateway's message and stops before the refund and before any live account is
                // created.
                if (cardProcessResponse.ErrorCode != 0)
                {
                    MessageBox.Show(this, cardProcessResponse.ErrorMessage, txtRes.ErrorFromProtx, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                URLResponseDetail response2 = provider.GetURLByTransactionType("REFUND");
                CardProcessingRequest reqRefund = new CardProcessingRequest();
                reqRefund.Amount = 1;
                reqRefund.Currency = "GBP";
                reqRefund.Description = "DESC";
                reqRefund.Vendor = this._prtxParameters.ProtxVendorName;
                reqRefund.TransactionID = Guid.NewGuid().ToString();
                reqRefund.TransactionType = CardTransactionTypeEnum.Refund;
                reqRefund.Vendor = this._prtxParameters.ProtxVendorName;
                reqRefund.ExpiryDate = DateTime.Now.AddYears(1);
                // These four lines link the refund to the payment just made, using the payment's
                // id and the processor id, security key and auth number from its response.
                reqRefund.RelatedTransactionId = request.TransactionID;
                reqRefund.RelatedProcessorTransactionId = cardProcessResponse.ProcessorTransactionId;
                reqRefund.RelatedSecurityKey = cardProcessResponse.SecurityKey;
                reqRefund.RelatedAuthNumber = cardProcessResponse.AuthNumber;
                processor.ServiceURL = response2.VendorURLs[0].ServiceURL;
                CardProcessingResponse refundProcessResponse = processor.Send(reqRefund);
                if (refundProcessResponse.ErrorCode != 0)
                {

                    MessageBox.Show(this, refundProcessResponse.ErrorMessage, txtRes.ErrorFromProtx, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }
            catch(Exception ex)
            {
                Trace.WriteLine(ex.ToString());
                return;
            }
            
            string strVendorName1 = txtVendorName.Text;
            string strPassword1 = GeneratePassword();
            // The live user is created with the same username and password as the test account.
            // The status changes to LiveAccount, disabling both buttons, only if that creation
            // succeeds.
            bool didSucceed = CreateUser(this._prtxParameters.AccountUserName, this._prtxParameters.AccountUserPassword, ProtxAccountStatus.LiveAccount);
            if (didSucceed)
            {
                this._prtxParameters.AccountStatus = ProtxAccountStatus.LiveAccount;
                this.btnLiveAccount.Enabled = false;
                this.btnTestAccount.Enabled = false;

                if (_callback != null)
                    _callback.Invoke();
            }
        }

        /// <summary>
        /// Builds the form's controls and their layout. The live button starts disabled and is
        /// enabled later, either by SetParameters or by a successful test account.
        /// </summary>
        private void InitializeComponent()
        {
            this.groupBox1 = new GroupBox();
            this.txtLivePassword = new TextBox();
            this.label3 = new Label();
            this.btnLiveAccount = new Button();
            this.btnTestAccount = new Button();
            this.txtVendorName = new TextBox();
            this.label1 = new Label();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.groupBox1.Controls.Add(this.txtLivePassword);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.btnLiveAccount);
            this.groupBox1.Controls.Add(this.btnTestAccount);
            this.groupBox1.Controls.Add(this.txtVendorName);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Location = new Point(12, 12);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new Size(309, 298);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Vendor Configuration";
            // 
            // txtLivePassword
            // 
            this.txtLivePassword.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtLivePassword.BackColor = SystemColors.Window;
            this.txtLivePassword.Location = new Point(109, 57);
            this.txtLivePassword.Name = "txtLivePassword";
            this.txtLivePassword.PasswordChar = '*';
            this.txtLivePassword.Size = new Size(194, 20);
            this.txtLivePassword.TabIndex = 3;
            this.txtLivePassword.TextChanged += new EventHandler(this.txtLivePassword_TextChanged);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new Point(5, 60);
            this.label3.Name = "label3";
            this.label3.Size = new Size(88, 13);
            this.label3.TabIndex = 5;
            this.label3.Text = "Admin &Password:";
            // 
            // btnLiveAccount
            // 
            this.btnLiveAccount.Enabled = false;
            this.btnLiveAccount.Location = new Point(168, 89);
            this.btnLiveAccount.Name = "btnLiveAccount";
            this.btnLiveAccount.Size = new Size(135, 23);
            this.btnLiveAccount.TabIndex = 6;
            this.btnLiveAccount.Text = "Activate Live Account";
            this.btnLiveAccount.UseVisualStyleBackColor = true;
            this.btnLiveAccount.Click += new EventHandler(this.btnLiveAccount_Click);
            // 
            // btnTestAccount
            // 
            this.btnTestAccount.Location = new Point(9, 89);
            this.btnTestAccount.Name = "btnTestAccount";
            this.btnTestAccount.Size = new Size(131, 23);
            this.btnTestAccount.TabIndex = 5;
            this.btnTestAccount.Text = "Activate Test Account";
            this.btnTestAccount.UseVisualStyleBackColor = true;
            this.btnTestAccount.Click += new EventHandler(this.btnTestAccount_Click);
            // 
            // txtVendorName
            // 
            this.txtVendorName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtVendorName.Location = new Point(108, 30);
            this.txtVendorName.Name = "txtVendorName";
            this.txtVendorName.Size = new Size(195, 20);
            this.txtVendorName.TabIndex = 1;
            this.txtVendorName.TextChanged += new EventHandler(this.txtVendorName_TextChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new Point(6, 30);
            this.label1.Name = "label1";
            this.label1.Size = new Size(75, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "&Vendor Name:";
            // 
            // ProtxPaymentProviderForm
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.ClientSize = new Size(333, 322);
            this.Controls.Add(this.groupBox1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new Size(341, 349);
            this.Name = "ProtxPaymentProviderForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Sage Pay";
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
