/*
 * Finds every occurrence of a fixed set of placeholder tokens in a text and records each one as an
 * IADropTarget. Callers can then ask which target covers a character index, or reset all coloring.
 * scanText must run before the other methods, because theDropTargets stays null until then.
 * unhighlightTokens also needs theEditBox to be set, since it freezes drawing of that window while
 * recoloring.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using IARichText;

namespace BelreTec
{
	public class IADroper
	{
		/// <summary>
		/// Column 0 holds the placeholder text. Column 1 holds a distinct object instance that each
		/// matching target carries as respondsTo, so targets can be told apart by token.
		/// </summary>
		private object[,] tokens;
		private ArrayList theDropTargets;
		private bool p_itemsHighlighted;
		private IARichText.IARichText p_theEditBox;

        /// <summary>
        /// Win32 call that stops a window from redrawing; passing IntPtr.Zero lets it redraw again.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        public static extern bool LockWindowUpdate(IntPtr hWndLock);
		
		public IADroper()
		{
			tokens = new object[10, 2];
			tokens[0, 0] = "«Member»";
			tokens[0, 1] = new object();
			tokens[1, 0] = "«Member1»";
			tokens[1, 1] = new object();
			tokens[2, 0] = "«Member2»";
			tokens[2, 1] = new object();
			tokens[3, 0] = "«Member3»";
			tokens[3, 1] = new object();
			tokens[4, 0] = "«Member4»";
			tokens[4, 1] = new object();
			tokens[5, 0] = "«Member5»";
			tokens[5, 1] = new object();
			tokens[6, 0] = "«Level»";
			tokens[6, 1] = new object();
			tokens[7, 0] = "«Dimension»";
			tokens[7, 1] = new object();
			tokens[8, 0] = "«Hierarchy»";
			tokens[8, 1] = new object();
			tokens[9, 0] = "«Member Name»";
			tokens[9, 1] = new object();
		}
		
		public IARichText.IARichText theEditBox
		{
			get
			{
				return p_theEditBox;
			}
			set
			{
				p_theEditBox = value;
			}
		}
		
		public void scanText(string theText)
		{
			int currentPos;
			int wordLength;
			//Clear the dropTargets
			theDropTargets = new ArrayList();
			//scan the text for the tokens
			for(int x = 0; x <= tokens.GetUpperBound(0); x++)
			{
				//scan in all locations
				wordLength = ((string)tokens[x, 0]).Length;
				// Targets are added grouped by token in table order, not by position in the text.
				currentPos = theText.IndexOf((string)tokens[x, 0]);
				while(currentPos != (int)-1)
				{
					IADropTarget aDropTarget = new IADropTarget();
					aDropTarget.startPos = currentPos;
					aDropTarget.length = wordLength;
					aDropTarget.respondsTo = tokens[x, 1];
					aDropTarget.myParent = this;
					theDropTargets.Add((object)aDropTarget);
					// The search restarts at the last character of the previous match. For
					// example, "«Level»«Level»" matches at 0, then searching from 6 finds the next
					// match at 7.
					currentPos = theText.IndexOf((string)tokens[x, 0], aDropTarget.startPos + aDropTarget.length - 1);
				}
			}
		}
		
		public void highlightTokens(IARichText.IARichText aText)
		{
			unhighlightTokens(aText);
			for(int x = 0; x < theDropTargets.Count; x++)
			{
				IADropTarget aDropTarget = (IADropTarget)theDropTargets[x];
			}
		}
		
		public void unhighlightTokens(IARichText.IARichText aText)
		{
            LockWindowUpdate(p_theEditBox.Handle);
            int savedPos = aText.SelectionStart;
			int savedLength = aText.SelectionLength;
			// Selecting everything lets one pair of assignments reset the whole text to black on
			// white.
			aText.SelectAll();
			aText.SelectionBackColor = System.Drawing.Color.White;
			aText.SelectionColor = System.Drawing.Color.Black;
			aText.SelectionStart = savedPos;
			aText.SelectionLength = savedLength;
			p_itemsHighlighted = false;
			//search for each droptarget, and de highlight it
			for(int x = 0; x < theDropTargets.Count; x++)
			{
				IADropTarget aDropTarget = (IADropTarget)theDropTargets[x];
				aDropTarget.highLighted = false;
			}
            LockWindowUpdate(IntPtr.Zero);    
		}
		
		public IADropTarget getDropTargetAt(int index)
		{
			//search for a target
			for(int x = 0; x < theDropTargets.Count; x++)
			{
				IADropTarget aDropTarget = (IADropTarget)theDropTargets[x];
				// The end is inclusive: with start 5 and length 7, indices 5 through 12 match, so
				// a caret just after the token still counts. The first hit in list order wins.
				if(index >= aDropTarget.startPos && index <= aDropTarget.startPos + aDropTarget.length)
					return aDropTarget;
			}
			return null;
		}
		
		public bool itemsHighlighted
		{
			get
			{
				return p_itemsHighlighted;
			}
			set
			{
				p_itemsHighlighted = value;
			}
		}
	}
}
