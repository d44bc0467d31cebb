namespace AIStoCRMContractMigration
{
    partial class SQLUpgrade
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SQLUpgrade));
            this.runSQLButton = new System.Windows.Forms.Button();
            this.buttonPanel = new System.Windows.Forms.Panel();
            this.testConnectionButton = new System.Windows.Forms.Button();
            this.mainPanel = new System.Windows.Forms.Panel();
            this.optionsGroupBox = new System.Windows.Forms.GroupBox();
            this.optionsPanel = new System.Windows.Forms.Panel();
            this.disclaimerCheckBox = new System.Windows.Forms.CheckBox();
            this.passwordTextBox = new System.Windows.Forms.TextBox();
            this.passwordLabel = new System.Windows.Forms.Label();
            this.userNameTextBox = new System.Windows.Forms.TextBox();
            this.usernameLabel = new System.Windows.Forms.Label();
            this.databaseTextBox = new System.Windows.Forms.TextBox();
            this.databaseLabel = new System.Windows.Forms.Label();
            this.serverTextBox = new System.Windows.Forms.TextBox();
            this.serverLabel = new System.Windows.Forms.Label();
            this.disclaimerGroupBox = new System.Windows.Forms.GroupBox();
            this.disclaimerLabel = new System.Windows.Forms.Label();
            this.buttonPanel.SuspendLayout();
            this.mainPanel.SuspendLayout();
            this.optionsGroupBox.SuspendLayout();
            this.optionsPanel.SuspendLayout();
            this.disclaimerGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // runSQLButton
            // 
            this.runSQLButton.Location = new System.Drawing.Point(220, 3);
            this.runSQLButton.Name = "runSQLButton";
            this.runSQLButton.Size = new System.Drawing.Size(75, 23);
            this.runSQLButton.TabIndex = 1;
            this.runSQLButton.Text = "Upgrade";
            this.runSQLButton.UseVisualStyleBackColor = true;
            this.runSQLButton.Click += new System.EventHandler(this.runSQLButton_Click);
            // 
            // buttonPanel
            // 
            this.buttonPanel.Controls.Add(this.testConnectionButton);
            this.buttonPanel.Controls.Add(this.runSQLButton);
            this.buttonPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.buttonPanel.Location = new System.Drawing.Point(10, 381);
            this.buttonPanel.Name = "buttonPanel";
            this.buttonPanel.Size = new System.Drawing.Size(300, 28);
            this.buttonPanel.TabIndex = 1;
            // 
            // testConnectionButton
            // 
            this.testConnectionButton.Location = new System.Drawing.Point(3, 2);
            this.testConnectionButton.Name = "testConnectionButton";
            this.testConnectionButton.Size = new System.Drawing.Size(106, 23);
            this.testConnectionButton.TabIndex = 0;
            this.testConnectionButton.Text = "Test Connection";
            this.testConnectionButton.UseVisualStyleBackColor = true;
            this.testConnectionButton.Click += new System.EventHandler(this.testConnectionButton_Click);
            // 
            // mainPanel
            // 
            this.mainPanel.Controls.Add(this.optionsGroupBox);
            this.mainPanel.Controls.Add(this.disclaimerGroupBox);
            this.mainPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mainPanel.Location = new System.Drawing.Point(10, 10);
            this.mainPanel.Name = "mainPanel";
            this.mainPanel.Size = new System.Drawing.Size(300, 371);
            this.mainPanel.TabIndex = 0;
            // 
            // optionsGroupBox
            // 
            this.optionsGroupBox.Controls.Add(this.optionsPanel);
            this.optionsGroupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.optionsGroupBox.Location = new System.Drawing.Point(0, 176);
            this.optionsGroupBox.Margin = new System.Windows.Forms.Padding(3, 0, 3, 0);
            this.optionsGroupBox.Name = "optionsGroupBox";
            this.optionsGroupBox.Padding = new System.Windows.Forms.Padding(5);
            this.optionsGroupBox.Size = new System.Drawing.Size(300, 195);
            this.optionsGroupBox.TabIndex = 10;
            this.optionsGroupBox.TabStop = false;
            this.optionsGroupBox.Text = "Server and Database";
            // 
            // optionsPanel
            // 
            this.optionsPanel.Controls.Add(this.disclaimerCheckBox);
            this.optionsPanel.Controls.Add(this.passwordTextBox);
            this.optionsPanel.Controls.Add(this.passwordLabel);
            this.optionsPanel.Controls.Add(this.userNameTextBox);
            this.optionsPanel.Controls.Add(this.usernameLabel);
            this.optionsPanel.Controls.Add(this.databaseTextBox);
            this.optionsPanel.Controls.Add(this.databaseLabel);
            this.optionsPanel.Controls.Add(this.serverTextBox);
            this.optionsPanel.Controls.Add(this.serverLabel);
            this.optionsPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.optionsPanel.Location = new System.Drawing.Point(5, 18);
            this.optionsPanel.Name = "optionsPanel";
            this.optionsPanel.Size = new System.Drawing.Size(290, 172);
            this.optionsPanel.TabIndex = 0;
            // 
            // disclaimerCheckBox
            // 
            this.disclaimerCheckBox.Location = new System.Drawing.Point(15, 15);
            this.disclaimerCheckBox.Name = "disclaimerCheckBox";
            this.disclaimerCheckBox.Size = new System.Drawing.Size(226, 39);
            this.disclaimerCheckBox.TabIndex = 18;
            this.disclaimerCheckBox.Text = "I have read and understand the statement above.";
            this.disclaimerCheckBox.UseVisualStyleBackColor = true;
            this.disclaimerCheckBox.CheckedChanged += new System.EventHandler(this.disclaimerCheckBox_CheckedChanged);
            // 
            // passwordTextBox
            // 
            this.passwordTextBox.Location = new System.Drawing.Point(101, 138);
            this.passwordTextBox.Name = "passwordTextBox";
            this.passwordTextBox.PasswordChar = '*';
            this.passwordTextBox.Size = new System.Drawing.Size(179, 20);
            this.passwordTextBox.TabIndex = 25;
            // 
            // passwordLabel
            // 
            this.passwordLabel.AutoSize = true;
            this.passwordLabel.Location = new System.Drawing.Point(14, 143);
            this.passwordLabel.Name = "passwordLabel";
            this.passwordLabel.Size = new System.Drawing.Size(56, 13);
            this.passwordLabel.TabIndex = 24;
            this.passwordLabel.Text = "Password:";
            // 
            // userNameTextBox
            // 
            this.userNameTextBox.Location = new System.Drawing.Point(101, 112);
            this.userNameTextBox.Name = "userNameTextBox";
            this.userNameTextBox.Size = new System.Drawing.Size(179, 20);
            this.userNameTextBox.TabIndex = 23;
            // 
            // usernameLabel
            // 
            this.usernameLabel.AutoSize = true;
            this.usernameLabel.Location = new System.Drawing.Point(14, 117);
            this.usernameLabel.Name = "usernameLabel";
            this.usernameLabel.Size = new System.Drawing.Size(63, 13);
            this.usernameLabel.TabIndex = 22;
            this.usernameLabel.Text = "User Name:";
            // 
            // databaseTextBox
            // 
            this.databaseTextBox.Location = new System.Drawing.Point(101, 86);
            this.databaseTextBox.Name = "databaseTextBox";
            this.databaseTextBox.Size = new System.Drawing.Size(179, 20);
            this.databaseTextBox.TabIndex = 21;
            // 
            // databaseLabel
            // 
            this.databaseLabel.AutoSize = true;
            this.databaseLabel.Location = new System.Drawing.Point(14, 91);
            this.databaseLabel.Name = "databaseLabel";
            this.databaseLabel.Size = new System.Drawing.Size(83, 13);
            this.databaseLabel.TabIndex = 19;
            this.databaseLabel.Text = "CRM Database:";
            // 
            // serverTextBox
            // 
            this.serverTextBox.Location = new System.Drawing.Point(101, 60);
            this.serverTextBox.Name = "serverTextBox";
            this.serverTextBox.Size = new System.Drawing.Size(179, 20);
            this.serverTextBox.TabIndex = 20;
            // 
            // serverLabel
            // 
            this.serverLabel.AutoSize = true;
            this.serverLabel.Location = new System.Drawing.Point(14, 65);
            this.serverLabel.Name = "serverLabel";
            this.serverLabel.Size = new System.Drawing.Size(41, 13);
            this.serverLabel.TabIndex = 17;
            this.serverLabel.Text = "Server:";
            // 
            // disclaimerGroupBox
            // 
            this.disclaimerGroupBox.Controls.Add(this.disclaimerLabel);
            this.disclaimerGroupBox.Dock = System.Windows.Forms.DockStyle.Top;
            this.disclaimerGroupBox.Location = new System.Drawing.Point(0, 0);
            this.disclaimerGroupBox.Name = "disclaimerGroupBox";
            this.disclaimerGroupBox.Size = new System.Drawing.Size(300, 176);
            this.disclaimerGroupBox.TabIndex = 9;
            this.disclaimerGroupBox.TabStop = false;
            this.disclaimerGroupBox.Text = "Important - Please read";
            // 
            // disclaimerLabel
            // 
            this.disclaimerLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.disclaimerLabel.Location = new System.Drawing.Point(3, 16);
            this.disclaimerLabel.Name = "disclaimerLabel";
            this.disclaimerLabel.Padding = new System.Windows.Forms.Padding(5);
            this.disclaimerLabel.Size = new System.Drawing.Size(294, 157);
            this.disclaimerLabel.TabIndex = 9;
            this.disclaimerLabel.Text = resources.GetString("disclaimerLabel.Text");
            // 
            // SQLUpgrade
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(320, 419);
            this.Controls.Add(this.mainPanel);
            this.Controls.Add(this.buttonPanel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SQLUpgrade";
            this.Padding = new System.Windows.Forms.Padding(10);
            this.Text = "Upgrade from AIS Integration";
            this.buttonPanel.ResumeLayout(false);
            this.mainPanel.ResumeLayout(false);
            this.optionsGroupBox.ResumeLayout(false);
            this.optionsPanel.ResumeLayout(false);
            this.optionsPanel.PerformLayout();
            this.disclaimerGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Button runSQLButton;
        private System.Windows.Forms.Panel buttonPanel;
        private System.Windows.Forms.Panel mainPanel;
        private System.Windows.Forms.Button testConnectionButton;
        private System.Windows.Forms.GroupBox optionsGroupBox;
        private System.Windows.Forms.GroupBox disclaimerGroupBox;
        private System.Windows.Forms.Label disclaimerLabel;
        private System.Windows.Forms.Panel optionsPanel;
        private System.Windows.Forms.CheckBox disclaimerCheckBox;
        private System.Windows.Forms.TextBox passwordTextBox;
        private System.Windows.Forms.Label passwordLabel;
        private System.Windows.Forms.TextBox userNameTextBox;
        private System.Windows.Forms.Label usernameLabel;
        private System.Windows.Forms.TextBox databaseTextBox;
        private System.Windows.Forms.Label databaseLabel;
        private System.Windows.Forms.TextBox serverTextBox;
        private System.Windows.Forms.Label serverLabel;
    }
}
