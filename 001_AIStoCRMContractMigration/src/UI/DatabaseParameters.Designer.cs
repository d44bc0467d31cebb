namespace AIStoCRMContractMigration.UI
{
    partial class DatabaseParameters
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

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.dp_server = new System.Windows.Forms.ComboBox();
            this.bt_findServers = new System.Windows.Forms.Button();
            this.tx_password = new System.Windows.Forms.TextBox();
            this.passwordLabel = new System.Windows.Forms.Label();
            this.tx_username = new System.Windows.Forms.TextBox();
            this.usernameLabel = new System.Windows.Forms.Label();
            this.databaseLabel = new System.Windows.Forms.Label();
            this.serverLabel = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.dp_database = new System.Windows.Forms.ComboBox();
            this.bt_findDatabase = new System.Windows.Forms.Button();
            this.dp_integration = new System.Windows.Forms.ComboBox();
            this.bt_findIntegration = new System.Windows.Forms.Button();
            this.bt_test = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(197, 12);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(128, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Database Parameters";
            // 
            // dp_server
            // 
            this.dp_server.FormattingEnabled = true;
            this.dp_server.Location = new System.Drawing.Point(281, 89);
            this.dp_server.Name = "dp_server";
            this.dp_server.Size = new System.Drawing.Size(155, 21);
            this.dp_server.TabIndex = 30;
            this.dp_server.TextUpdate += new System.EventHandler(this.dp_server_TextUpdate);
            // 
            // bt_findServers
            // 
            this.bt_findServers.Location = new System.Drawing.Point(440, 88);
            this.bt_findServers.Name = "bt_findServers";
            this.bt_findServers.Size = new System.Drawing.Size(22, 22);
            this.bt_findServers.TabIndex = 31;
            this.bt_findServers.Text = "...";
            this.bt_findServers.UseVisualStyleBackColor = true;
            this.bt_findServers.Click += new System.EventHandler(this.bt_findServers_Click);
            // 
            // tx_password
            // 
            this.tx_password.Location = new System.Drawing.Point(281, 142);
            this.tx_password.Name = "tx_password";
            this.tx_password.PasswordChar = '*';
            this.tx_password.Size = new System.Drawing.Size(180, 20);
            this.tx_password.TabIndex = 33;
            this.tx_password.TextChanged += new System.EventHandler(this.tx_password_TextChanged);
            // 
            // passwordLabel
            // 
            this.passwordLabel.AutoSize = true;
            this.passwordLabel.Location = new System.Drawing.Point(184, 145);
            this.passwordLabel.Name = "passwordLabel";
            this.passwordLabel.Size = new System.Drawing.Size(56, 13);
            this.passwordLabel.TabIndex = 34;
            this.passwordLabel.Text = "Password:";
            // 
            // tx_username
            // 
            this.tx_username.Location = new System.Drawing.Point(281, 116);
            this.tx_username.Name = "tx_username";
            this.tx_username.Size = new System.Drawing.Size(180, 20);
            this.tx_username.TabIndex = 32;
            this.tx_username.TextChanged += new System.EventHandler(this.tx_username_TextChanged);
            // 
            // usernameLabel
            // 
            this.usernameLabel.AutoSize = true;
            this.usernameLabel.Location = new System.Drawing.Point(184, 119);
            this.usernameLabel.Name = "usernameLabel";
            this.usernameLabel.Size = new System.Drawing.Size(63, 13);
            this.usernameLabel.TabIndex = 32;
            this.usernameLabel.Text = "User Name:";
            // 
            // databaseLabel
            // 
            this.databaseLabel.AutoSize = true;
            this.databaseLabel.Location = new System.Drawing.Point(184, 173);
            this.databaseLabel.Name = "databaseLabel";
            this.databaseLabel.Size = new System.Drawing.Size(83, 13);
            this.databaseLabel.TabIndex = 29;
            this.databaseLabel.Text = "CRM Database:";
            // 
            // serverLabel
            // 
            this.serverLabel.AutoSize = true;
            this.serverLabel.Location = new System.Drawing.Point(184, 94);
            this.serverLabel.Name = "serverLabel";
            this.serverLabel.Size = new System.Drawing.Size(41, 13);
            this.serverLabel.TabIndex = 28;
            this.serverLabel.Text = "Server:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(184, 199);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(91, 13);
            this.label2.TabIndex = 38;
            this.label2.Text = "Integration Name:";
            this.label2.Visible = false;
            // 
            // dp_database
            // 
            this.dp_database.FormattingEnabled = true;
            this.dp_database.Location = new System.Drawing.Point(281, 170);
            this.dp_database.Name = "dp_database";
            this.dp_database.Size = new System.Drawing.Size(155, 21);
            this.dp_database.TabIndex = 34;
            this.dp_database.TextUpdate += new System.EventHandler(this.dp_database_TextUpdate);
            // 
            // bt_findDatabase
            // 
            this.bt_findDatabase.Location = new System.Drawing.Point(440, 170);
            this.bt_findDatabase.Name = "bt_findDatabase";
            this.bt_findDatabase.Size = new System.Drawing.Size(22, 22);
            this.bt_findDatabase.TabIndex = 35;
            this.bt_findDatabase.Text = "...";
            this.bt_findDatabase.UseVisualStyleBackColor = true;
            this.bt_findDatabase.Click += new System.EventHandler(this.bt_findDatabase_Click);
            // 
            // dp_integration
            // 
            this.dp_integration.FormattingEnabled = true;
            this.dp_integration.Location = new System.Drawing.Point(281, 199);
            this.dp_integration.Name = "dp_integration";
            this.dp_integration.Size = new System.Drawing.Size(155, 21);
            this.dp_integration.TabIndex = 36;
            this.dp_integration.Visible = false;
            this.dp_integration.TextUpdate += new System.EventHandler(this.dp_integration_TextUpdate);
            // 
            // bt_findIntegration
            // 
            this.bt_findIntegration.Location = new System.Drawing.Point(440, 199);
            this.bt_findIntegration.Name = "bt_findIntegration";
            this.bt_findIntegration.Size = new System.Drawing.Size(22, 22);
            this.bt_findIntegration.TabIndex = 37;
            this.bt_findIntegration.Text = "...";
            this.bt_findIntegration.UseVisualStyleBackColor = true;
            this.bt_findIntegration.Visible = false;
            this.bt_findIntegration.Click += new System.EventHandler(this.bt_findIntegration_Click);
            // 
            // bt_test
            // 
            this.bt_test.Location = new System.Drawing.Point(356, 243);
            this.bt_test.Name = "bt_test";
            this.bt_test.Size = new System.Drawing.Size(106, 23);
            this.bt_test.TabIndex = 38;
            this.bt_test.Text = "Test Connection";
            this.bt_test.UseVisualStyleBackColor = true;
            this.bt_test.Click += new System.EventHandler(this.bt_test_Click);
            // 
            // DatabaseParameters
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.bt_test);
            this.Controls.Add(this.dp_integration);
            this.Controls.Add(this.bt_findIntegration);
            this.Controls.Add(this.dp_database);
            this.Controls.Add(this.bt_findDatabase);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.dp_server);
            this.Controls.Add(this.bt_findServers);
            this.Controls.Add(this.tx_password);
            this.Controls.Add(this.passwordLabel);
            this.Controls.Add(this.tx_username);
            this.Controls.Add(this.usernameLabel);
            this.Controls.Add(this.databaseLabel);
            this.Controls.Add(this.serverLabel);
            this.Controls.Add(this.label1);
            this.Name = "DatabaseParameters";
            this.ResumeLayout(false);
            this.PerformLayout();

        }
     

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox dp_server;
        private System.Windows.Forms.Button bt_findServers;
        private System.Windows.Forms.TextBox tx_password;
        private System.Windows.Forms.Label passwordLabel;
        private System.Windows.Forms.TextBox tx_username;
        private System.Windows.Forms.Label usernameLabel;
        private System.Windows.Forms.Label databaseLabel;
        private System.Windows.Forms.Label serverLabel;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox dp_database;
        private System.Windows.Forms.Button bt_findDatabase;
        private System.Windows.Forms.ComboBox dp_integration;
        private System.Windows.Forms.Button bt_findIntegration;
        private System.Windows.Forms.Button bt_test;
      


        #endregion
    }
}
