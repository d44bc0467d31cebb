namespace TalteTo
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Runtime.InteropServices;
	using System.Windows.Forms;
    using System.Collections;

	/// <summary>
	/// A User Control containing a MDX editor and drop target, and a 
	/// Tree View of all the built in MDX functions, and a Tree View of the
	/// Source Objects in the Connected Cube.
	/// </summary>
	public class TalteTo : System.Windows.Forms.UserControl
	{
        /// <summary>
        /// Win32 values: the GetSystemMetrics index for swapped mouse buttons, and the virtual-key
        /// codes of the physical right and left buttons.
        /// </summary>
        private const int SM_SWAPBUTTON = 23;
        private const int VK_RBUTTON	= 2;
        private const int VK_LBUTTON    = 1;

        // Dll's needed to get Left Click down and Cursor position without messing around with timers!
        [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        public static extern bool GetCursorPos(ref Point lpPoint);
        
        [DllImport("user32.dll", CharSet = CharSet.Auto, SetLastError = true)] 
        public static extern bool ScreenToClient(IntPtr hWnd, ref Point lpPoint);

        [DllImport("User32.dll")]
        public static extern short GetKeyState(int nVirtKey);

        [DllImport("User32.dll")]
        public static extern int GetSystemMetrics(int nIndex);

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.Splitter splHoriz;
        private System.Windows.Forms.Panel pnlTop;
        private System.Windows.Forms.TreeView trvFunctions;
        private System.Windows.Forms.Splitter splVert;
        private System.Windows.Forms.TreeView trvCube;

        private ArrayList p_expandList;
        private IADroper aDroper;

        private IARichText.IARichText edtMDX;
        private int dropPos;
        private System.Windows.Forms.Timer tmrMousePos;
        private System.Windows.Forms.ImageList imgCube;
        private System.Windows.Forms.ImageList imgFuncs;
        private object dragItem;
        private string p_theMDX;
        private IAEngine.IAUserSession.IASession p_session;
        int maxDisplay;
        string more;
        public string theMDX
        {
            get
            {
                // Returns the editor's current text, not p_theMDX, so user edits are included.
                return edtMDX.Text;
            }
            set
            {
                p_theMDX = value;
                edtMDX.Text = p_theMDX;
            }
        }

        /// <summary>
        /// Constructor - standard
        /// </summary>
		public TalteTo()
		{
			// Controls must exist before the constructor returns, because the public members use
			// edtMDX and the trees.
			InitializeComponent();
            p_expandList = new ArrayList();
        }

        /// <summary>
        /// Returns the Session of the connected Cube
        /// </summary>
        public IAEngine.IAUserSession.IASession theSession
        {
            get
            {
                return p_session;
            }
        }

        /// <summary>
        /// establishes the connection to the cube in the given session,
        /// populates the Cube tree view with the cube's structure
        /// </summary>
        /// <param name="aSession">the open session to connect to</param>
        /// <param name="optionalSingleDimension">optional name of a single dimension to display</param>
		public  void connect(IAEngine.IAUserSession.IASession aSession, string optionalSingleDimension)
        {
            bool filter;
            Microsoft.Win32.RegistryKey rk;

            IAEngine.IAUserSession.IADimension aDimension;
            IAEngine.IAUserSession.IAHierarchy aHierarchy;
            IAEngine.IAUserSession.IALevel aLevel;
            IAEngine.IAUserSession.IAMember aMember;
            IAEngine.IAUserSession.IAMemberSet aMemberSet;

            TreeNode cubeNode, dimensionNode, hierNode, levelNode, memberNode, placeHolder;
            int i, j, k, l;

            maxDisplay = 100;
            try
            {
                rk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\\BridaTix\\Excel Edition\\4.0");
                if (rk != null)
                {
                    // this value set in the Professional Excel control panel
                    maxDisplay = (int)rk.GetValue("treePagingSize",100);
                    rk.Close();
                }
            }
            catch
            {
                // Any failure reading the setting, including a value that is not an int, falls
                // back to 100.
                maxDisplay = 100;
            }
            // A paging size of 0 means no limit, so every member is fetched in one page.
            if (maxDisplay == 0)
            {
                maxDisplay = Int32.MaxValue;
            }

            // Built once per connect. Example: maxDisplay 100 gives "<<Double click for next
            // 100>>".
            more = "<<Double click for next " + maxDisplay.ToString() + ">>";

            p_session = aSession;

            // load the tree view
            trvCube.BeginUpdate();
            trvCube.Nodes.Clear();

            cubeNode = trvCube.Nodes.Add(aSession.Cube.Caption);

            cubeNode.Tag = aSession.Cube;
            cubeNode.ImageIndex = 13;
            cubeNode.SelectedImageIndex = 13;

            for (i = 0; i < aSession.Dimensions.Count; i++)
            {
                aDimension = (IAEngine.IAUserSession.IADimension)aSession.Dimensions[i];
                
                filter = true;
                // An empty string shows every dimension. Otherwise only the dimension whose Name
                // (not Caption) matches is added.
                if (optionalSingleDimension != "")
                {
                    if (aDimension.Name == optionalSingleDimension)
                    {
                        filter = true;
                    }
                    else
                    {
                        filter = false;
                    }
                }
                
                if (filter)
                {
                    dimensionNode = cubeNode.Nodes.Add(aDimension.Caption);
                    dimensionNode.Tag = aDimension;
                    dimensionNode.ImageIndex = 12;
                    dimensionNode.SelectedImageIndex = 12;

                    for (j = 0; j < aDimension.Hierarchies.Count; j++)
                    {
                        aHierarchy = (IAEngine.IAUserSession.IAHierarchy)aDimension.Hierarchies[j];
                        hierNode = dimensionNode.Nodes.Add(aHierarchy.Caption);
                        hierNode.Tag = aHierarchy;
                        hierNode.ImageIndex = 14;
                        hierNode.SelectedImageIndex = 14;

                        for (k = 0; k < aHierarchy.Levels.Count; k++)
                        {
                            aLevel = (IAEngine.IAUserSession.IALevel)aHierarchy.Levels[k];
                            levelNode = hierNode.Nodes.Add(aLevel.Caption);
                            levelNode.Tag = aLevel;

                            // Level icons are indexed by level number in imgCube. Levels 12 and
                            // deeper share image 11, because images 12 to 15 are used for
                            // dimension, cube, hierarchy and more nodes.
                            if(aLevel.LevelNumber < 12)
                            {
                                levelNode.ImageIndex = aLevel.LevelNumber;
                                levelNode.SelectedImageIndex = aLevel.LevelNumber;
                            }
                            else
                            {
                                levelNode.ImageIndex = 11;
                                levelNode.SelectedImageIndex = 11;
                            }

                            if (k == 0)
                            {
                                // Members are loaded only for the first level of each hierarchy.
                                // Deeper members appear by expanding parent members through
                                // placeholders.
                                aMemberSet = aLevel.GetMembers(0,this.maxDisplay);
                                // attach the member nodes
                                for (l = 0; l < aMemberSet.Count; l++)
                                {
                                    aMember = (IAEngine.IAUserSession.IAMember)aMemberSet[l];
                                    memberNode = levelNode.Nodes.Add(aMember.Caption);
                                    memberNode.Tag = aMember;
                                    // attach a place holder for each node that is a parent
                                    if (aMember.IsParent)
                                    {
                                        placeHolder = memberNode.Nodes.Add("__placeholder");
                                        // The placeholder's Tag is the node itself.
                                        // trvCube_AfterExpand tells a placeholder from a real
                                        // child only by a Tag of type TreeNode, so member and more
                                        // nodes must never carry a TreeNode tag.
                                        placeHolder.Tag = placeHolder;
                                    }
                                }
                                
                                // attach a more node if necessary
                                if (aMemberSet.Count < aLevel.MemberCount)
                                {
                                    // attach a more node here
                                    IAMore aMore = new IAMore(maxDisplay);
                                    memberNode = levelNode.Nodes.Add(more);
                                    memberNode.Tag = aMore;
                                    memberNode.ImageIndex = 15;
                                    memberNode.SelectedImageIndex = 15;
                                }
                            }
                        }
                    }
                }
            }

            cubeNode.Expand();
            trvCube.EndUpdate();

            // The functions tree comes from the same session's source, so it is rebuilt on every
            // connect.
            createFunctions(aSession);
        }

        /// <summary>
        /// Populates the Functions Tree View with IADragFunctions, encapsulates the source objects
        /// name and syntax
        /// </summary>
        /// <param name="aSession">the session to get the source object from</param>
        private void createFunctions(IAEngine.IAUserSession.IASession aSession) 
        {
            IADragFunction aDragFunction;
            TreeNode aNode, catNode;
            ArrayList catList, funcList;
            int i, j;
            IAEngine.IAMDXFunction aFunc;

            IAEngine.IASource aSource = aSession.Source;

            catList = aSource.MDXFunctions.Categories;
            trvFunctions.BeginUpdate();
            trvFunctions.Nodes.Clear();
            for (i = 0;i < catList.Count;i++)
            {
                catNode = trvFunctions.Nodes.Add(catList[i].ToString());  
                catNode.ImageIndex = 0;
                catNode.SelectedImageIndex = 1;
                funcList = aSource.MDXFunctions.FunctionsInCategory(catList[i].ToString());
                for (j = 0;j < funcList.Count;j++)
                {
                    aFunc = (IAEngine.IAMDXFunction)funcList[j];
                    aDragFunction = new IADragFunction();
                    aDragFunction.display = aFunc.Caption;
                    aDragFunction.syntax = aFunc.Syntax;
                    aNode = catNode.Nodes.Add(aFunc.Caption);
                    aNode.ImageIndex = 2;
                    aNode.SelectedImageIndex = 2;
                    // The IADragFunction tag is what edtMDX_DragDrop checks to choose plain text
                    // insertion. Category nodes carry no Tag, so trvFunctions_ItemDrag never
                    // starts a drag for them.
                    aNode.Tag = aDragFunction;
                }
            }
            trvFunctions.EndUpdate();
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(TalteTo));
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.trvCube = new System.Windows.Forms.TreeView();
			this.imgCube = new System.Windows.Forms.ImageList(this.components);
			this.splVert = new System.Windows.Forms.Splitter();
			this.trvFunctions = new System.Windows.Forms.TreeView();
			this.imgFuncs = new System.Windows.Forms.ImageList(this.components);
			this.splHoriz = new System.Windows.Forms.Splitter();
			this.pnlTop = new System.Windows.Forms.Panel();
			this.edtMDX = new IARichText.IARichText();
			this.tmrMousePos = new System.Windows.Forms.Timer(this.components);
			this.pnlBottom.SuspendLayout();
			this.pnlTop.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.trvCube);
			this.pnlBottom.Controls.Add(this.splVert);
			this.pnlBottom.Controls.Add(this.trvFunctions);
			this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlBottom.Location = new System.Drawing.Point(0, 264);
			this.pnlBottom.Name = "pnlBottom";
			this.pnlBottom.Size = new System.Drawing.Size(632, 224);
			this.pnlBottom.TabIndex = 12;
			// 
			// trvCube
			// 
			this.trvCube.Dock = System.Windows.Forms.DockStyle.Fill;
			this.trvCube.ImageList = this.imgCube;
			this.trvCube.Location = new System.Drawing.Point(0, 0);
			this.trvCube.Name = "trvCube";
			this.trvCube.Size = new System.Drawing.Size(315, 224);
			this.trvCube.TabIndex = 6;
			this.trvCube.MouseDown += new System.Windows.Forms.MouseEventHandler(this.trvCube_MouseDown);
			this.trvCube.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.trvCube_AfterExpand);
			this.trvCube.DoubleClick += new System.EventHandler(this.trvCube_DoubleClick);
			this.trvCube.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.trvCube_ItemDrag);
			// 
			// imgCube
			// 
			this.imgCube.ImageSize = new System.Drawing.Size(16, 16);
			this.imgCube.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgCube.ImageStream")));
			this.imgCube.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// splVert
			// 
			this.splVert.Dock = System.Windows.Forms.DockStyle.Right;
			this.splVert.Location = new System.Drawing.Point(315, 0);
			this.splVert.Name = "splVert";
			this.splVert.Size = new System.Drawing.Size(5, 224);
			this.splVert.TabIndex = 5;
			this.splVert.TabStop = false;
			// 
			// trvFunctions
			// 
			this.trvFunctions.Dock = System.Windows.Forms.DockStyle.Right;
			this.trvFunctions.ImageList = this.imgFuncs;
			this.trvFunctions.Location = new System.Drawing.Point(320, 0);
			this.trvFunctions.Name = "trvFunctions";
			this.trvFunctions.Size = new System.Drawing.Size(312, 224);
			this.trvFunctions.TabIndex = 4;
			this.trvFunctions.MouseDown += new System.Windows.Forms.MouseEventHandler(this.trvFunctions_MouseDown);
			this.trvFunctions.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.trvFunctions_AfterSelect);
			this.trvFunctions.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.trvFunctions_ItemDrag);
			// 
			// imgFuncs
			// 
			this.imgFuncs.ImageSize = new System.Drawing.Size(16, 16);
			this.imgFuncs.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgFuncs.ImageStream")));
			this.imgFuncs.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// splHoriz
			// 
			this.splHoriz.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.splHoriz.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.splHoriz.Location = new System.Drawing.Point(0, 256);
			this.splHoriz.Name = "splHoriz";
			this.splHoriz.Size = new System.Drawing.Size(632, 8);
			this.splHoriz.TabIndex = 13;
			this.splHoriz.TabStop = false;
			// 
			// pnlTop
			// 
			this.pnlTop.Controls.Add(this.edtMDX);
			this.pnlTop.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlTop.Location = new System.Drawing.Point(0, 0);
			this.pnlTop.Name = "pnlTop";
			this.pnlTop.Size = new System.Drawing.Size(632, 256);
			this.pnlTop.TabIndex = 14;
			// 
			// edtMDX
			// 
			this.edtMDX.AcceptsTab = true;
			this.edtMDX.AllowDrop = true;
			this.edtMDX.AutoWordSelection = true;
			this.edtMDX.DetectUrls = false;
			this.edtMDX.Dock = System.Windows.Forms.DockStyle.Fill;
			this.edtMDX.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.edtMDX.HideSelection = false;
			this.edtMDX.Location = new System.Drawing.Point(0, 0);
			this.edtMDX.Name = "edtMDX";
			this.edtMDX.Size = new System.Drawing.Size(632, 256);
			this.edtMDX.TabIndex = 6;
			this.edtMDX.Text = "";
			this.edtMDX.DragDrop += new System.Windows.Forms.DragEventHandler(this.edtMDX_DragDrop);
			this.edtMDX.DragEnter += new System.Windows.Forms.DragEventHandler(this.edtMDX_DragEnter);
			// 
			// tmrMousePos
			// 
			this.tmrMousePos.Interval = 1;
			this.tmrMousePos.Tick += new System.EventHandler(this.tmrMousePos_Tick);
			// 
			// TalteTo
			// 
			this.Controls.Add(this.pnlTop);
			this.Controls.Add(this.splHoriz);
			this.Controls.Add(this.pnlBottom);
			this.Name = "TalteTo";
			this.Size = new System.Drawing.Size(632, 488);
			this.Load += new System.EventHandler(this.TalteTo_Load);
			this.pnlBottom.ResumeLayout(false);
			this.pnlTop.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

        private void trvCube_AfterExpand(object sender, System.Windows.Forms.TreeViewEventArgs e)
        {
            IAEngine.IAUserSession.IAMember aMember;
            IAEngine.IAUserSession.IAMember childMember;
            TreeNode aNode;

            // Shows a wait cursor while children load, since fetching a page of members may take
            // time.
            this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
            this.trvCube.BeginUpdate();

            aNode = e.Node;
            if (aNode != null)
            {
                TreeNode childNode, moreNode;
                object aTag;

                aTag = aNode.Tag;
                // Only a sole child can be a placeholder. Removing it before loading means the
                // first real page replaces it rather than sitting beside it.
                if (aNode.Nodes.Count == 1)
                {
                    // get rid of the place holder
                    if (aNode.Nodes[0].Tag.GetType() == typeof(TreeNode))
                    {
                        aNode.Nodes[0].Remove();
                    }
                }

                if (aTag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
                {
                    aMember = (IAEngine.IAUserSession.IAMember)aNode.Tag;
                    
                    // expand only once, the  aNode.IsExpanded property is false every
                    // time afterExpands are fired for some reason!
                    if (this.p_expandList.IndexOf(aMember) == -1)
                    {
                        IAEngine.IAUserSession.IAMemberSet aMemberSet = aMember.GetChildren(0, maxDisplay);

                        if (aMemberSet.Count > 0)
                        {
                            // attach children
                            this.p_expandList.Add(aMember);

                            for (int j = 0; j < aMemberSet.Count; j++)
                            {
                                childMember = (IAEngine.IAUserSession.IAMember)aMemberSet[j];
                                childNode = aNode.Nodes.Add(childMember.Caption);
                                childNode.Tag = childMember;

                                if (childMember.LevelNumber < 12)
                                {
                                    childNode.SelectedImageIndex = childMember.LevelNumber;
                                    childNode.ImageIndex = childMember.LevelNumber;
                                }
                                else
                                {
                                    childNode.SelectedImageIndex = 11;
                                    childNode.ImageIndex = 11;
                                }

                                if (childMember.GetChildrenCount() > 0)
                                {
                                    // attach a place holder for each node that is a parent
                                    childNode = childNode.Nodes.Add("__placeholder");
                                    childNode.Tag = childNode;
                                }
                                  
                            }
                            // attach a more node to expanded node if necessary
                            if (aMember.GetChildrenCount() > maxDisplay)
                            {
                                // attach a more node to the member node
                                IAMore aMore = new IAMore(maxDisplay);
                                moreNode = aNode.Nodes.Add(more);
                                moreNode.Tag = aMore;
                                moreNode.ImageIndex = 15;
                                moreNode.SelectedImageIndex = 15;
                            }
                        }
                    }
                }
            }

            this.trvCube.EndUpdate();
            this.Cursor = System.Windows.Forms.Cursors.Default;
        }

        /// <summary>
        /// start a drag operation if a drag function is picked
        /// </summary>
        private void trvFunctions_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
        {
            TreeNode aNode;
            aNode = (TreeNode)e.Item;
            if (aNode != null)
            {
                dragItem = aNode.Tag;
                if (dragItem != null)
                {
                    trvFunctions.DoDragDrop(dragItem, DragDropEffects.Copy | DragDropEffects.Move);
                }
            }
        }

        /// <summary>
        /// start a drag operation if a cube item is picked
        /// </summary>
        private void trvCube_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
        {
            TreeNode aNode;
            aNode = (TreeNode)e.Item;
            if (aNode != null && !(aNode.Tag is IAMore))
            {
                this.dragItem = aNode.Tag;
                trvCube.DoDragDrop(dragItem, DragDropEffects.Copy | DragDropEffects.Move);
            }
        }

        /// <summary>
        /// refreshes the drag droper which recalculates markers and textual context
        /// kick off a timer to continuously test if the mouse cursor is in the
        /// mdx editor
        /// </summary>
        private void edtMDX_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
        {
            if (dragItem != null)
            {
                // refresh the drag droper
                // ignore functions cos they are textual sometimes same as dims etc
                if (dragItem.GetType() != typeof(IADragFunction))
                {
                    
                    aDroper = new IADroper();
                    aDroper.theEditBox = edtMDX;
                    aDroper.scanText(edtMDX.Text);
                    aDroper.highlightTokens((IAEngine.IARoot)dragItem, edtMDX);
                    this.tmrMousePos.Enabled = true;
                }
                // Any non-null drag item is accepted as a copy, including function drags that get
                // no highlighting.
                e.Effect = DragDropEffects.Copy;
            }
        }

        /// <summary>
        /// if the drag item is a dimension, a valid drop target was found and the 
        /// droper has found an exising dim in the text then replace it, otherwise 
        /// just insert the text at the MDXPos
        /// </summary>
        private void edtMDX_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {
            if (dragItem != null)
            {
                if (dragItem.GetType() == typeof(IADragFunction))
                {
                    // insert the function text
                    IADragFunction aFunc = (IADragFunction)dragItem;

                    // dropPos is the caret captured on MouseDown in either tree. It must lie
                    // within 0..Text.Length, or Substring throws.
                    string s1 = edtMDX.Text.Substring(0, dropPos);
                    string s2 = edtMDX.Text.Substring(dropPos);
                    // Pads the insertion with spaces. Example: "SELECT FROM" with dropPos 6 gives
                    // "SELECT " + name + " FROM", and dropPos moves to 7 to match the added space.
                    if (!s1.EndsWith(" "))
                    {
                        s1 += " ";
                        dropPos ++;
                    }
                    if (!s2.StartsWith(" "))
                    {
                        s2 = " " + s2;
                    }
                    // "(none)" marks a function without parameters, so no brackets are written.
                    if (aFunc.syntax != "(none)")
                    {
                        edtMDX.Text = s1 + aFunc.display + "(" + aFunc.syntax + ")" + s2;
                    }
                    else
                    {	// no params just output function name
                        edtMDX.Text = s1 + aFunc.display + s2;
                    }
                    edtMDX.SelectionStart = dropPos + aFunc.syntax.Length;
                    this.dragItem = null;
                }
                else
                {
                    tmrMousePos.Enabled = false;

                    // if we've found an appropriate target then replace the text
                    Point p = new Point();
                    // The drop position comes from the live cursor, converted to editor client
                    // coordinates, not from the caret. Only the fallback insert uses dropPos.
                    p = edtMDX.PointToClient(Control.MousePosition);
                    int textPos = edtMDX.GetCharIndexFromPosition(p);

                    // double check that there's a drop target where the drag was dropped
                    IADropTarget aTarget;
                    // Re-checks the target at the drop point, since the highlighted target from
                    // the last tick may not be under the cursor.
                    aTarget = aDroper.getDropTargetAt((IAEngine.IARoot) dragItem, textPos);
                    IAEngine.IARoot aItem = (IAEngine.IARoot) dragItem;
                    
                    if ( aTarget != null )
                    {
                        aTarget.replaceText(edtMDX, aItem.Name);
                        this.dragItem = null;
                    }
                    else
                    {
                        // otherwise just insert it at the caret
                        this.dragItem = null;
                        // dragItem is cleared and the highlights removed before the text is
                        // rebuilt, because the timer and the droper no longer apply once dropped.
                        tmrMousePos.Enabled = false;
                        aDroper.unhighlightTokens(edtMDX);
                        
                        string s1 = edtMDX.Text.Substring(0, this.dropPos);
                        string s2 = edtMDX.Text.Substring(this.dropPos);
                        edtMDX.Text = s1 + aItem.Name + s2;
                        edtMDX.SelectionStart = this.dropPos + aItem.Name.Length;
                    }
                }
            }
        }
    
        /// <summary>
        /// monitor the cursor position checking to see if it is within the
        /// mdx editor, if it is highlight the nearest target
        /// </summary>
        private void tmrMousePos_Tick(object sender, System.EventArgs e)
        {
            Point p = new Point();
            p = edtMDX.PointToClient(Control.MousePosition);
            if ((p.X < 0) || (p.Y < 0) || (p.X > edtMDX.Width) || (p.Y > edtMDX.Height))
            {
                // not in the edit area restore highlights

                // needed to restore the highlighting after dragging out of the edit area and cancelling the drag...
                aDroper.unhighlightTokens(edtMDX);

                // stop checking if mouse button is up
                if (!isLeftMouseButtonDown())
                {
                    this.dragItem = null;
                    tmrMousePos.Enabled = false;
                }
            }
            else
            {
                // in the edit area, so find the nearest appropriate
                // target and highlight it
                int textPos = edtMDX.GetCharIndexFromPosition(p);
                IADropTarget aTarget;
                // The timer is only enabled for non-function drags, so dragItem is expected to be
                // an IARoot here and aDroper to have been built for it in edtMDX_DragEnter.
                IAEngine.IARoot aItem = (IAEngine.IARoot) dragItem;
                aTarget = aDroper.getDropTargetAt(aItem, textPos);
                if (aTarget != null)
                {
                    if (!aTarget.highLighted)
                    {
                        aTarget.highLight(edtMDX);
                    }
                }
                else
                {
                    // if no target found but there are targets highlighted, rehighlight the tokens
                    if (aDroper.itemsHighlighted)
                    {
                        aDroper.highlightTokens(aItem, edtMDX);   
                    }
                }
            }
        }

        private bool isLeftMouseButtonDown()
        {
            // The framework reports the primary button as Left, swapped buttons included.
            return (Control.MouseButtons & MouseButtons.Left) != 0;
        }

        /// <summary>
        /// changes the selected item's icon to open while unchanging the mru item
        /// </summary>
        private void trvFunctions_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
        {
            trvFunctions.BeginUpdate();

            // remember connect() initialises all the nodes to closed folder icon ;-)
            TreeNode aNode;
            for (int i = 0;i < trvFunctions.Nodes.Count; i++)
            {
                // Resets only top-level category icons to the closed image. The category holding
                // the selected function then gets the open image.
                trvFunctions.Nodes[i].ImageIndex = 0;
            }
            aNode = trvFunctions.SelectedNode;
            if (aNode != null)
            {
                // A selected category has no parent, so every category stays closed.
                if (aNode.Parent != null)
                {
                    aNode.Parent.ImageIndex = 1;
                }    
            }
            trvFunctions.EndUpdate();
        }

        /// <summary>
        /// makes the bottom panel half the height
        /// </summary>
        private void TalteTo_Load(object sender, System.EventArgs e)
        {
            // Splits the control evenly between the editor and the two trees, and between the two
            // trees side by side.
            pnlBottom.Height = this.Height / 2;
            trvFunctions.Width = this.Width / 2;
        }

        /// <summary>
        /// store the caret position in the event of a drop
        /// </summary>
        private void trvCube_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Captured before the drag starts, while the editor still holds the caret the user
            // left there.
            dropPos = edtMDX.SelectionStart;
        }

        /// <summary>
        /// store the caret position in the event of a drop
        /// </summary>
        private void trvFunctions_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            dropPos = edtMDX.SelectionStart;
        }

        /// <summary>
        /// which is really a double click!
        /// starts listing from the incremented paging position
        /// </summary>
        private void trvCube_DoubleClick(object sender, System.EventArgs e)
        {
            trvCube.BeginUpdate();
            if (trvCube.SelectedNode != null)
            {
                TreeNode aNode = trvCube.SelectedNode;
                if (aNode.Tag.GetType() == typeof(IAMore))
                {
                    IAMore aMore = (IAMore)aNode.Tag;
                    IAEngine.IAUserSession.IAMemberSet aSet;
                    int totalSoFar;
                    // A more node sits either under a member (child paging) or under a level
                    // (level member paging). Any other parent ends the handler here.
                    if (aNode.Parent.Tag.GetType() == typeof(IAEngine.IAUserSession.IAMember))
                    {
                        IAEngine.IAUserSession.IAMember aMember = (IAEngine.IAUserSession.IAMember)aNode.Parent.Tag;
                        aSet =  aMember.GetChildren(aMore.thisPosition,this.maxDisplay);
                        totalSoFar = aSet.Count;
                    }
                    else if (aNode.Parent.Tag.GetType() == typeof(IAEngine.IAUserSession.IALevel))
                    {
                        IAEngine.IAUserSession.IALevel aLevel = (IAEngine.IAUserSession.IALevel)aNode.Parent.Tag;
                        aSet = aLevel.GetMembers(aMore.thisPosition,this.maxDisplay);
                        totalSoFar = aSet.Count;
                    }
                    else
                    {
                        return;
                    }

                    TreeNode childNode, moreNode;
                    int imageIndex;
                    IAEngine.IAUserSession.IAMember aMemb;
                    for (int i = 0;i < totalSoFar;i++)
                    {
                        aMemb = (IAEngine.IAUserSession.IAMember)aSet[i];

                        // New members are appended after the current more node, which is removed
                        // at the end, so the more node stays last in the parent's list.
                        childNode = aNode.Parent.Nodes.Add(aMemb.Caption);
                        childNode.Tag = aMemb;

                        if (aMemb.LevelNumber < 12)
                        {
                            imageIndex = aMemb.LevelNumber;
                        }
                        else
                        {
                            imageIndex = 11;
                        }

                        childNode.ImageIndex = imageIndex;
                        childNode.SelectedImageIndex = imageIndex;

                        if (aMemb.GetChildrenCount() != 0)
                        {
                            // attach a place holder for each node that is a parent
                            childNode = childNode.Nodes.Add("__placeHolder__");
                            childNode.Tag = childNode;
                        }
                    }
                    // Another more node is added only when this page came back full. Example:
                    // maxDisplay 100 at position 100 loading 100 members adds a node at 200.
                    if (aSet.Count >= this.maxDisplay)
                    {
                        moreNode = aNode.Parent.Nodes.Add(this.more);

                        moreNode.ImageIndex = 17;
                        moreNode.SelectedImageIndex = 17;
                        // The next page starts one page further on, at thisPosition + maxDisplay.
                        moreNode.Tag = new IAMore(aMore.thisPosition+this.maxDisplay);
                    }
                    // remove the current more node
                    aNode.Remove();
                }
            }
            trvCube.EndUpdate();
        }

        /// <summary>
        /// disconnects from the cube, so cube and function tree views are cleared out
        /// </summary>
        public void disconnect()
        {
            trvCube.BeginUpdate();
            trvCube.Nodes.Clear();
            trvCube.EndUpdate();
            
            trvFunctions.BeginUpdate();
            trvFunctions.Nodes.Clear();
            trvFunctions.EndUpdate();

            // The session is dropped so theSession returns null until the next connect.
            p_session = null;
            p_expandList.Clear();

        }
	}
}
