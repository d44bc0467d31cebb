/*
 * Finds placeholder tokens in an edit box's text and records each occurrence as a drop target that
 * accepts one kind of object. It then colors or clears those targets while a dragged object is
 * over the box. scanText must run first, because highlightTokens, unhighlightTokens and
 * getDropTargetAt all walk the list it builds, and each rescan replaces the old targets.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace TalteTo{
	//holds all tokens, editbox handling
	public class IADroper{
		/// <summary>
		/// Each row pairs a token string in column 0 with a sample object in column 1; the sample's
		/// runtime type decides which dragged objects that token accepts.
		/// </summary>
		private Object[,] tokens;
		private System.Collections.ArrayList theDropTargets;
		
		private bool p_itemsHighlighted;
		private IARichText.IARichText p_theEditBox;
		[DllImport("user32.dll")]
		public static extern bool LockWindowUpdate(IntPtr hWndLock);

		public IADroper(){
			tokens = new Object[10,2];
			tokens[0,0] = "«Member»";		tokens[0,1] = new IAEngine.IAUserSession.IAMember();
			tokens[1,0] = "«Member1»";		tokens[1,1] = new IAEngine.IAUserSession.IAMember();
			tokens[2,0] = "«Member2»";		tokens[2,1] = new IAEngine.IAUserSession.IAMember();
			tokens[3,0] = "«Member3»";		tokens[3,1] = new IAEngine.IAUserSession.IAMember();
			tokens[4,0] = "«Member4»";		tokens[4,1] = new IAEngine.IAUserSession.IAMember();
			tokens[5,0] = "«Member5»";		tokens[5,1] = new IAEngine.IAUserSession.IAMember();
			tokens[6,0] = "«Level»";		tokens[6,1] =	new IAEngine.IAUserSession.IALevel();
			tokens[7,0] = "«Dimension»";	tokens[7,1] =	new IAEngine.IAUserSession.IADimension();
			tokens[8,0] = "«Hierarchy»";	tokens[8,1] =	new IAEngine.IAUserSession.IAHierarchy();
			tokens[9,0] = "«Member Name»";	tokens[9,1] =	new IAEngine.IAUserSession.IAMember();//this is OK, object types not values are being compared
		}

		public IARichText.IARichText theEditBox{
			get{return p_theEditBox;}
			set{p_theEditBox = value;}
		}
		
		public void scanText(String theText){
			theDropTargets = new System.Collections.ArrayList();
			
			for(int i=0;i<=tokens.GetUpperBound(0);i++){
				String theToken = (String)tokens[i,0];
				if(theToken!=null){
					int seqo = theText.IndexOf(theToken);
					while(seqo!=-1){
						IADropTarget newTarget = new IADropTarget();
						newTarget.startPos = seqo;
						newTarget.length = theToken.Length;
						newTarget.respondsTo = tokens[i,1];
						newTarget.myParent = this;

						theDropTargets.Add(newTarget);
						
						// The search resumes at the match's last character, so each later
						// occurrence of the same token becomes its own target.
						seqo = theText.IndexOf(theToken,newTarget.startPos+newTarget.length-1);
					}
				}
			}
		}

		public void highlightTokens(IAEngine.IARoot source, IARichText.IARichText aText){
			unhighlightTokens(aText);
			for(int i=0;i<theDropTargets.Count;i++){
				IADropTarget currentTarget = (IADropTarget)theDropTargets[i];
				// The types must be exactly equal, so a subclass of the sample's type does not
				// match.
				if(currentTarget.respondsTo.GetType()==source.GetType()){
					currentTarget.lightUp(aText);
				}
			}
		}

 
		public void unhighlightTokens(IARichText.IARichText aText){
		int holdSelS = aText.SelectionStart;
		int holdSelL = aText.SelectionLength;
		// Selecting everything resets all colors at once; the saved selection is restored
		// afterwards so the caret and the user's selection stay where they were.
		aText.SelectAll();
		aText.SelectionBackColor = System.Drawing.Color.White;
		aText.SelectionColor = System.Drawing.Color.Black;
		aText.SelectionStart=holdSelS;
		aText.SelectionLength=holdSelL;
		
		itemsHighlighted = false;
		
		for(int i=0;i<theDropTargets.Count;i++){
			IADropTarget currentTarget = (IADropTarget)theDropTargets[i];
			currentTarget.highLighted = false;
		}
		}

		public IADropTarget getDropTargetAt(IAEngine.IARoot source, int index){
			for(int i=0;i<theDropTargets.Count;i++){
				IADropTarget currentTarget = (IADropTarget)theDropTargets[i];
				// The end bound is inclusive, so a target with startPos 10 and length 8 matches
				// indexes 10 through 18; the first matching target in scan order wins.
				if(index>=currentTarget.startPos && index<=currentTarget.startPos+currentTarget.length && currentTarget.respondsTo.GetType()==source.GetType()){
					return currentTarget;
				}
			}
			// Null means no target for the dragged object's type lies at that index.
			return null;
		}

		public bool itemsHighlighted{get{return p_itemsHighlighted;}set{p_itemsHighlighted = value;}}
	}
}
