/*
 * A Windows Forms control for writing MDX. The top half holds a rich-text editor; the bottom half
 * holds two trees, one for a cube's dimensions, hierarchies, levels and members, and one for MDX
 * functions grouped by category. connect fills both trees from a session and must run before
 * anything can be dragged, and disconnect empties them again. Members load lazily in pages of
 * maxDisplay, using placeholder children and "more" nodes. Dropping a tree node on the editor
 * inserts text at the caret position recorded on mouse-down, and for members a 1 ms timer
 * highlights drop targets under the cursor.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using ValmeVex.AdomdProxy;
using IAEngine;
using IARichText;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using BelreTec;

namespace BelreTec
{
	public class TalteTo : UserControl
	{
		/// <summary>
		/// GetCursorPos and ScreenToClient together turn the screen cursor position into editor
		/// client coordinates, which the drop handler and the timer map to a character index.
		/// </summary>
		[DllImport("user32.dll")]
		public static extern bool GetCursorPos(ref System.Drawing.Point lpPoint);
		[DllImport("user32.dll")]
		public static extern bool ScreenToClient(IntPtr hWnd, ref System.Drawing.Point lpPoint);
		/// <summary>
		/// GetSystemMetrics and GetKeyState are used only by isLeftMouseButtonDown.
		/// </summary>
		[DllImport("User32.dll")]
		public static extern short GetKeyState(int nVirtKey);
		[DllImport("User32.dll")]
		public static extern int GetSystemMetrics(int nIndex);

		/// <summary>
		/// GetSystemMetrics returns nonzero for this index when the left and right mouse buttons
		/// are swapped.
		/// </summary>
		private const int SM_SWAPBUTTON = 23;
		/// <summary>
		/// When the buttons are swapped, the right-button key code is the one tested as the primary
		/// button.
		/// </summary>
		private const int VK_RBUTTON = 0x02;
		private const int VK_LBUTTON = 0x01;

		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.TreeView trvFunctions;
		private System.Windows.Forms.Splitter splVert;
		private System.Windows.Forms.TreeView trvCube;
		private System.Windows.Forms.Splitter splHoriz;
		private System.Windows.Forms.Panel pnlTop;
		private IARichText.IARichText edtMDX;
		private System.Windows.Forms.Timer tmrMousePos;
		private System.Windows.Forms.ImageList imgCube;
		private System.Windows.Forms.ImageList imgFuncs;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// A new instance is made on each DragEnter of a non-function item, and the timer and
		/// DragDrop use it, so they rely on DragEnter having run first.
		/// </summary>
		private IADroper aDroper;
		/// <summary>
		/// Holds members whose children have already been loaded, so a second expansion does not
		/// add them again; disconnect sets it to null and connect recreates it.
		/// </summary>
		private ArrayList p_expandList;
		private BICubeDef p_session;
		/// <summary>
		/// Holds the editor caret position, taken on mouse-down in either tree, which DragDrop uses
		/// as the insertion point.
		/// </summary>
		private int dropPos;
		/// <summary>
		/// Holds the Tag of the node being dragged; the editor's drag handlers act only while this
		/// is non-null.
		/// </summary>
		private Object dragItem;
		private string p_theMDX;
		/// <summary>
		/// Page size for member loading; connect sets it, and int.MaxValue stands for no paging.
		/// </summary>
		private int maxDisplay;
		private string more;
		private bool connected;

		#region Input & Output Properties

		/// <summary>
		/// The setter keeps the value and shows it; the getter reads the editor, so it returns the
		/// user's edits and dropped text.
		/// </summary>
		public string theMDX
		{
			set
			{
				p_theMDX = value;
				edtMDX.Text = p_theMDX;
			}

			get
			{
				return edtMDX.Text;
			}
		}

		#endregion

		public TalteTo()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// connect recreates this list if disconnect has nulled it.
			p_expandList = new ArrayList();

		}

		/// <summary>
		/// Rebuilds the cube tree from the session's cube, reads the page size and then builds the
		/// function tree.
		/// </summary>
		public void connect(IAEngine.IAUserSession.IASession aSession, string optionalSingleDimension)
		{
			
			BICubeDef aCube = aSession.Cubedef;

			try
			{
				
				// Reads treePagingSize under the current user and defaults to 100 when the value
				// is absent, or on any exception such as a non-integer value. If the key is
				// missing, maxDisplay keeps its earlier value, which on the first connect is 0 and
				// so becomes unlimited below.
				RegistryKey key = Registry.CurrentUser.OpenSubKey("SOFTWARE\\BridaTix\\Excel Edition\\4.0");
				if (key != null)
				{
					maxDisplay = (int)key.GetValue("treePagingSize", 100);
					key.Close();
				}
				
			}
			catch
			{
				maxDisplay = 100;
			}

			// A page size of zero means everything is fetched in one call.
			if (maxDisplay == 0)
			{
				maxDisplay = int.MaxValue;
			}

			// For example, a size of 100 gives "<<Double click for next 100>>".
			more = "<<Double click for next " + maxDisplay.ToString() + ">>";			

			p_session = aCube;

			if (p_expandList == null)
			{
				p_expandList = new ArrayList();
			}

			BIDimension aDimension;
			BIHierarchy aHierarchy;
			BILevel aLevel;
			
			TreeNode miColNode;
			TreeNode dimensionNode;
			TreeNode hierarchyNode;
			TreeNode levelNode;
			TreeNode memberNode;
			TreeNode	 placeHolder;


			// BeginUpdate and EndUpdate stop the tree from redrawing for each added node.
			trvCube.BeginUpdate();
			trvCube.Nodes.Clear();

			// Image indexes are: cube 13, dimension 12, hierarchy 14, level by level number, and
			// more-node 15.
			miColNode = trvCube.Nodes.Add (aCube.Caption);
			miColNode.Tag = aCube;
			miColNode.ImageIndex = 13;
			miColNode.SelectedImageIndex = 13;						

			for (int i=0; i<aCube.Dimensions.Count; i++)
			{
				aDimension = aCube.Dimensions[i];
				bool allowed = true;
				allowed = true;

				if (allowed)
				{
					dimensionNode = miColNode.Nodes.Add (aDimension.Caption);
					dimensionNode.Tag = aDimension;
					dimensionNode.ImageIndex = 12;
					dimensionNode.SelectedImageIndex = 12;
			
					for (int j=0; j<aDimension.Hierarchies.Count; j++)
					{
						aHierarchy = aDimension.Hierarchies[j];

						hierarchyNode = dimensionNode.Nodes.Add (aHierarchy.Caption);
						hierarchyNode.Tag = aHierarchy;
						hierarchyNode.ImageIndex = 14;
						hierarchyNode.SelectedImageIndex = 14;
			
						for (int k=0; k<aHierarchy.Levels.Count; k++)
						{
							aLevel = aHierarchy.Levels[k];

							levelNode = hierarchyNode.Nodes.Add (aLevel.Caption);
							levelNode.Tag = aLevel;

							// Level numbers 0 to 11 pick their own icon; deeper levels share icon
							// 11.
							if (aLevel.LevelNumber < 12)
							{
								levelNode.ImageIndex = aLevel.LevelNumber;
								levelNode.SelectedImageIndex = aLevel.LevelNumber;
							}
							else
							{
								levelNode.ImageIndex = 11;
								levelNode.SelectedImageIndex = 11;
							}

							// Only the first level of each hierarchy gets members up front,
							// starting at position 0; deeper members arrive when a member node is
							// expanded.
							if (k==0)
							{
								BIMemberCollection members = aLevel.GetMembers (0, maxDisplay);
			
								for (int l=0; l<members.Count; l++)
								{
									BIMember aMember = members[l];
									memberNode = levelNode.Nodes.Add (aMember.Caption);
									memberNode.Tag = aMember;

									// The dummy child makes the tree show an expand glyph. Its Tag
									// is the node itself, and AfterExpand uses that to recognise
									// and remove it.
									if (aMember.ChildCount > 0)
									{
										placeHolder = memberNode.Nodes.Add("__placeholder");
										placeHolder.Tag = placeHolder;
									}
								}

								// For example, 100 fetched out of 250 adds a more-node whose
								// IAMore starts the next page at 100.
								if (members.Count < aLevel.MemberCount)
								{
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

			miColNode.Expand();
			trvCube.EndUpdate();
			
			createFunctions(aSession);

			connected = true;
		}
		
		private void createFunctions(IAEngine.IAUserSession.IASession aSession)
		{
			IADragFunction aFunction;
			TreeNode aNode;
			TreeNode parentNode;
			ArrayList categories;
			ArrayList functions;
			IAMDXFunction anMDXFunction;

			IASource  aSource = aSession.Source;

			categories = aSource.MDXFunctions.Categories;

			trvFunctions.BeginUpdate();
			trvFunctions.Nodes.Clear();

			for (int i=0; i<categories.Count; i++)
			{
				parentNode = trvFunctions.Nodes.Add(categories[i].ToString());
				parentNode.ImageIndex = 0;
				parentNode.SelectedImageIndex = 1;

				functions = aSource.MDXFunctions.FunctionsInCategory(categories[i].ToString());

				for (int j=0; j<functions.Count; j++)
				{
					anMDXFunction = (IAMDXFunction)functions[j];

					aFunction = new IADragFunction();
					aFunction.display = anMDXFunction.Caption;
					aFunction.syntax = anMDXFunction.Syntax;

					aNode = parentNode.Nodes.Add(anMDXFunction.Caption);
					aNode.ImageIndex = 2;
					aNode.SelectedImageIndex = 2;
					aNode.Tag = aFunction;
				}
			}

			trvFunctions.EndUpdate();
		}

		#region Win Form Designer generated code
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
			this.edtMDX.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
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
		#endregion

		/// <summary>
		/// Removes a lone placeholder child, then loads the first page of a member's children
		/// unless that member was loaded before.
		/// </summary>
		private void trvCube_AfterExpand(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			Cursor = Cursors.WaitCursor;
			trvCube.BeginUpdate();

			TreeNode aNode = e.Node;

			if (aNode != null)
			{
				BIMember aMember;
				BIMemberCollection children;
				BIMember anotherMember;
				TreeNode memberNode;
				TreeNode placeHolder;
				TreeNode moreNode;
				Object theTag;

				theTag = aNode.Tag;

				// A placeholder is known by its Tag being a TreeNode, not by its text.
				if (aNode.Nodes.Count == 1)
				{
					if ((aNode.Nodes[0].Tag).GetType() == typeof(TreeNode))
					{
						aNode.Nodes[0].Remove();
					}
				}

				// The comparison is on the exact type. Cube, dimension, hierarchy and level nodes
				// already got their children in connect.
				if (theTag.GetType() == typeof(BIMember))
				{
					aMember = (BIMember)aNode.Tag;

					// A member enters p_expandList only when children come back, so an empty
					// result is asked for again on the next expansion.
					if (p_expandList.IndexOf(aMember) == -1)
					{
						children = aMember.GetChildren(0, maxDisplay);					
						if (children.Count > 0)
						{
							p_expandList.Add(aMember);

							for (int i=0; i<children.Count; i++)
							{
								anotherMember = children[i];
								memberNode = aNode.Nodes.Add(anotherMember.Caption);
								memberNode.Tag = anotherMember;
								if (anotherMember.LevelDepth < 12)
								{
									memberNode.SelectedImageIndex = anotherMember.LevelDepth;
									memberNode.ImageIndex = anotherMember.LevelDepth;
								}
								else
								{
									memberNode.SelectedImageIndex = 11;
									memberNode.ImageIndex = 11;
								}

								if (anotherMember.ChildCount > 0)
								{
									placeHolder = memberNode.Nodes.Add("__placeholder");
									placeHolder.Tag = placeHolder;
								}
							}

							// Here the more-node depends on the member's total ChildCount
							// exceeding the page size, not on the number returned.
							if (aMember.ChildCount > maxDisplay)
							{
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
			trvCube.EndUpdate();
			Cursor = Cursors.Default;
		}
		
		/// <summary>
		/// Category nodes have no Tag, so only function nodes start a drag.
		/// </summary>
		private void trvFunctions_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
		{
			TreeNode aNode = (TreeNode)e.Item;

			if (aNode != null)
			{
				dragItem = aNode.Tag;

				if(dragItem != null)
				{
					trvFunctions.DoDragDrop(dragItem, DragDropEffects.Copy | DragDropEffects.Move);
				}
			}
		}

		/// <summary>
		/// Any cube-tree node can be dragged, but the drop handler inserts text only for members.
		/// </summary>
		private void trvCube_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
		{
			TreeNode aNode = (TreeNode)e.Item;

			if (aNode != null)
			{
				dragItem = aNode.Tag;

				trvCube.DoDragDrop(dragItem, DragDropEffects.Copy | DragDropEffects.Move);
			}
		}

		/// <summary>
		/// For cube items, scans the editor text into tokens, highlights them and starts cursor
		/// tracking. The effect becomes Copy only when dragItem is set, so drags from outside this
		/// control stay at no effect.
		/// </summary>
		private void edtMDX_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{			
			if (dragItem != null)
			{
				if (dragItem.GetType() != typeof(IADragFunction))
				{
					aDroper = new IADroper();
					aDroper.theEditBox = edtMDX;
					aDroper.scanText(edtMDX.Text);
					aDroper.highlightTokens(edtMDX);

					tmrMousePos.Enabled = true;
				}

				e.Effect = DragDropEffects.Copy;
			}
		}

		private void edtMDX_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{			
			if (dragItem != null)
			{
				BIMember aMember;
				string theText;
				string leftOfIt;
				string rightOfIt;

				if (dragItem.GetType() == typeof(IADragFunction))
				{
					IADragFunction aFunction = (IADragFunction)dragItem;

					// Pads the function with spaces on both sides. For example, with "SELECT FROM"
					// and dropPos 6, the left part becomes "SELECT " and dropPos becomes 7, and
					// with display Avg and syntax Set the text becomes "SELECT Avg(Set) FROM". The
					// caret then goes to 7+3=10.
					leftOfIt = edtMDX.Text.Substring(0, dropPos);
					rightOfIt = edtMDX.Text.Substring(dropPos);

					if (!leftOfIt.EndsWith(" "))
					{
						leftOfIt = leftOfIt + " ";
						dropPos++;
					}

					if (!rightOfIt.StartsWith(" "))
					{
						rightOfIt = " " + rightOfIt;
					}

					// The syntax "(none)" marks a function written without an argument list.
					if (aFunction.syntax != "(none)")
					{
						theText = leftOfIt + aFunction.display + "(" + aFunction.syntax + ")" + rightOfIt;
					}
					else
					{
						theText = leftOfIt + aFunction.display + rightOfIt;
					}

					edtMDX.Text = theText;
					edtMDX.SelectionStart = dropPos + aFunction.syntax.Length;
				}
				else
				{
					// For members, stops tracking and asks the droper for a target at the
					// character under the cursor.
					tmrMousePos.Enabled = false;

					System.Drawing.Point cursorPos = new System.Drawing.Point();

					GetCursorPos (ref cursorPos);
					ScreenToClient(edtMDX.Handle, ref cursorPos);

					int position = edtMDX.GetCharIndexFromPosition(cursorPos);
					IADropTarget dropTarget = aDroper.getDropTargetAt(position);

					// Nodes that are not members, such as dimensions, levels and more-nodes,
					// insert nothing and clear the highlighting.
					aMember = dragItem as BIMember;
					if (aMember == null)
					{
						dragItem = null;
						aDroper.unhighlightTokens(edtMDX);
						return;
					}

					// A target has its token replaced with the member's Name, while a free drop
					// inserts the UniqueName.
					if (dropTarget != null)
					{					
						dropTarget.replaceText(edtMDX, aMember.Name);
					}
					else
					{
						dragItem = null;
						tmrMousePos.Enabled = false;

						aDroper.unhighlightTokens(edtMDX);

						leftOfIt = edtMDX.Text.Substring(0, dropPos);
						rightOfIt = edtMDX.Text.Substring(dropPos);

						// Inserts at the caret taken on mouse-down and puts the caret just after
						// the inserted name.
						theText = leftOfIt + aMember.UniqueName + rightOfIt;

						edtMDX.Text = theText;
						edtMDX.SelectionStart = dropPos + aMember.UniqueName.Length;

					}
				}
			}
		}

		/// <summary>
		/// Runs every millisecond during a member drag. Outside the editor it clears highlights and
		/// ends tracking once the primary button is up. Inside, it highlights the target under the
		/// cursor, or restores the token highlighting when there is none.
		/// </summary>
		private void tmrMousePos_Tick(object sender, System.EventArgs e)
		{
			System.Drawing.Point cursorPos = new System.Drawing.Point();

			GetCursorPos (ref cursorPos);
			ScreenToClient(edtMDX.Handle, ref cursorPos);

			if (cursorPos.X < 0 ||
				cursorPos.Y < 0 ||
				cursorPos.X > edtMDX.Width ||
				cursorPos.Y > edtMDX.Height)
			{
				aDroper.unhighlightTokens(edtMDX);
				if (!isLeftMouseButtonDown())
				{
					dragItem = null;
					tmrMousePos.Enabled = false;
				}
			}
			else
			{
				int position = edtMDX.GetCharIndexFromPosition(cursorPos);
				IADropTarget dropTarget = aDroper.getDropTargetAt(position);

				if (dropTarget != null)
				{
					if (!dropTarget.highLighted)
					{
						dropTarget.highLight(edtMDX);
					}
				}
				else
				{
					if (aDroper.itemsHighlighted)
					{
						aDroper.highlightTokens(edtMDX);
					}
				}
			}
		}

		/// <summary>
		/// GetKeyState sets the high bit for a pressed key, so the short is negative while the
		/// primary button is down.
		/// </summary>
		private bool isLeftMouseButtonDown()
		{
			int result; 
			result = GetSystemMetrics(SM_SWAPBUTTON);

			int vKey;

			if (result == 0)
			{
				vKey = VK_LBUTTON;
			}
			else
			{
				vKey = VK_RBUTTON;
			}
			return GetKeyState(vKey) < 0;

		}
		/// <summary>
		/// Resets every category icon to 0, then gives the selected function's category icon 1.
		/// </summary>
		private void trvFunctions_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			trvFunctions.BeginUpdate();

			for (int i=0; i<trvFunctions.Nodes.Count; i++)
			{
				trvFunctions.Nodes[i].ImageIndex = 0;
			}

			TreeNode selNode = trvFunctions.SelectedNode;

			if (selNode != null)
			{
				if (selNode.Parent != null)
				{
					selNode.Parent.ImageIndex = 1;
				}
			}

			trvFunctions.EndUpdate();
		}

		/// <summary>
		/// Splits the control in halves; for example, 632x488 gives a bottom panel 244 high and a
		/// function tree 316 wide.
		/// </summary>
		private void TalteTo_Load(object sender, System.EventArgs e)
		{
			pnlBottom.Height = (this.Height / 2);
			trvFunctions.Width = (this.Width / 2);
		}

		private void trvCube_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Recorded on mouse-down, before any drag starts, so DragDrop knows where the caret
			// was.
			dropPos = edtMDX.SelectionStart;			
		}

		private void trvFunctions_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			dropPos = edtMDX.SelectionStart;			
		}

		/// <summary>
		/// Double-clicking a more-node fetches the next page from thisPosition out of the parent
		/// member or level. For example, with a size of 100 at position 100, a full page adds a new
		/// more-node at 200, while 40 members add none. The new nodes go after the clicked node,
		/// which is then removed, so the more-node stays last.
		/// </summary>
		private void trvCube_DoubleClick(object sender, System.EventArgs e)
		{
			BIMember aMember;
			BILevel  aLevel;
			TreeNode moreNode;
			int imageIndex;

			trvCube.BeginUpdate();

			TreeNode aTreeNode = trvCube.SelectedNode;

			if (aTreeNode != null)
			{
				if (aTreeNode.Tag.GetType() == typeof(IAMore))
				{
					IAMore aMore = (IAMore)aTreeNode.Tag;
					BIMemberCollection members;
					int count;

					if (aTreeNode.Parent.Tag.GetType() == typeof(BIMember))
					{
						aMember = (BIMember)aTreeNode.Parent.Tag;
						members = aMember.GetChildren(aMore.thisPosition,maxDisplay);

						count = members.Count;
					}
					else
					{
						if (aTreeNode.Parent.Tag.GetType() == typeof(BILevel))
						{
							aLevel = (BILevel)aTreeNode.Parent.Tag;
														
							members = aLevel.GetMembers(aMore.thisPosition, maxDisplay);
							count = members.Count;
						}
						else
						{
							return;
						}
					}

					for (int i=0; i<count; i++)
					{				
						aMember = members[i];

						moreNode = aTreeNode.Parent.Nodes.Add(aMember.Caption);
						moreNode.Tag = aMember;
						if (aMember.LevelDepth < 12)
						{
							imageIndex = aMember.LevelDepth;
						}
						else
						{
							imageIndex = 11;
						}

						moreNode.ImageIndex = imageIndex;
						moreNode.SelectedImageIndex = imageIndex;

						// The different placeholder text does not matter, since AfterExpand tests
						// the Tag type.
						if (aMember.ChildCount != 0 )
						{
							moreNode = moreNode.Nodes.Add("__placeHolder__");
							moreNode.Tag = moreNode;
						}
					}

					if (members.Count >= maxDisplay)
					{
						moreNode = aTreeNode.Parent.Nodes.Add(more);
						moreNode.ImageIndex = 17;
						moreNode.SelectedImageIndex = 17;
						moreNode.Tag = new IAMore(aMore.thisPosition + maxDisplay);
					}

					aTreeNode.Remove();
				}
			}
			trvCube.EndUpdate();

		}

		/// <summary>
		/// Does nothing unless connected, and connect must run again before the trees are used.
		/// </summary>
		public void disconnect()
		{
			if (connected)
			{
				trvCube.BeginUpdate();
				trvCube.Nodes.Clear();
				trvCube.EndUpdate();
				
				trvFunctions.BeginUpdate();
				trvFunctions.Nodes.Clear();
				trvFunctions.EndUpdate();
				p_session = null;

				p_expandList.Clear();
				p_expandList = null;

				connected = false;
			}
		}
	}
}
