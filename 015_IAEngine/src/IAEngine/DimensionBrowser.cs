/*
 * Shows a dialog that lists one dimension as a root tree node, with its hierarchies as child
 * nodes, and records which hierarchy the user picks. The constructor builds the tree. Clicking Ok
 * accepts only a childless node, stores that hierarchy's unique name and closes the form. The
 * window's control box is hidden.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace IAEngine
{
    public class DimensionBrowser : Form
    {
        /// <summary>
        /// Stays null until Ok accepts a selection, so callers read it after the dialog closes.
        /// </summary>
        public string SelectedHierarchy;
        private System.ComponentModel.IContainer components;
        private TreeView trvDimHiers;
        private Button butOk;
        
        public DimensionBrowser(global::IAEngine.IAUserSession.IADimension dimension)
        {
            InitializeComponent();
            TreeNode DimNode, HierNode;
            DimNode = trvDimHiers.Nodes.Add(dimension.UniqueName, dimension.Caption);
            foreach (global::IAEngine.IAUserSession.IAHierarchy theHier in dimension.Hierarchies)
            {
                HierNode = DimNode.Nodes.Add(theHier.UniqueName, theHier.Caption);
                // The Tag keeps the hierarchy object so butOk_Click can cast it back and read its
                // UniqueName.
                HierNode.Tag = theHier;
            }
        }

        private void butCancel_Click(object sender, EventArgs e)
        {
        }

        private void butOk_Click(object sender, EventArgs e)
        {
            // Requiring a childless node rejects the dimension root whenever it has hierarchies
            // under it.
            if (trvDimHiers.SelectedNode != null && trvDimHiers.SelectedNode.Nodes.Count == 0)
            {
                global::IAEngine.IAUserSession.IAHierarchy theHier = (global::IAEngine.IAUserSession.IAHierarchy)trvDimHiers.SelectedNode.Tag;
                SelectedHierarchy = theHier.UniqueName;
                this.Close();
            }
            else
            {
                MessageBox.Show("Please Select a hierarchy");
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.trvDimHiers = new TreeView();
            this.butOk = new Button();
            this.SuspendLayout();
            // 
            // trvDimHiers
            // 
            this.trvDimHiers.Location = new Point(17, 19);
            this.trvDimHiers.Name = "trvDimHiers";
            this.trvDimHiers.Size = new Size(260, 318);
            this.trvDimHiers.TabIndex = 0;
            // 
            // butOk
            // 
            this.butOk.Location = new Point(202, 343);
            this.butOk.Name = "butOk";
            this.butOk.Size = new Size(75, 23);
            this.butOk.TabIndex = 1;
            this.butOk.Text = "Ok";
            this.butOk.UseVisualStyleBackColor = true;
            this.butOk.Click += new EventHandler(this.butOk_Click);
            // 
            // DimensionBrowser
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(289, 372);
            this.ControlBox = false;
            this.Controls.Add(this.butOk);
            this.Controls.Add(this.trvDimHiers);
            this.Name = "DimensionBrowser";
            this.Text = "DimensionBrowser";
            this.ResumeLayout(false);
        }
    }
}
