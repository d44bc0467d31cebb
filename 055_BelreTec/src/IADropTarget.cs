/*
 * Describes one span of a rich text box, given by a start index and a length, together with an
 * opaque object the span answers to. Its methods recolor that span or replace its text, then put
 * the user's selection back by number. highLight also marks both itself and its owning IADroper as
 * highlighted, so myParent must be set before it is called.
 */
using BelreTec;
using IARichText;
using System.Drawing;

namespace BelreTec
{
	public class IADropTarget
	{
		private int p_start;
		private int p_length;
		private object p_respondsTo;
		private bool p_highLighted;
		private BelreTec.IADroper p_myParent;
		
		public IADropTarget()
		{
		}
		
		public int startPos
		{
			get
			{
				return p_start;
			}
			set
			{
				p_start = value;
			}
		}
		
		public int length
		{
			get
			{
				return p_length;
			}
			set
			{
				p_length = value;
			}
		}
		
		public object respondsTo
		{
			get
			{
				return p_respondsTo;
			}
			set
			{
				p_respondsTo = value;
			}
		}
		
		public void lightUp(IARichText.IARichText aText)
		{
			int savedPos = aText.SelectionStart;
			int savedLength = aText.SelectionLength;
			// Coloring applies to the current selection, so the span is selected first and the
			// saved selection is restored afterwards.
			aText.Select(p_start, p_length);
			aText.SelectionBackColor = System.Drawing.Color.Yellow;
			aText.SelectionColor = System.Drawing.Color.Black;
			aText.SelectionStart = savedPos;
			aText.SelectionLength = savedLength;
		}

        public void replaceText(IARichText.IARichText aText, string newText)
		{
			int savedPos = aText.SelectionStart;
			int savedLength = aText.SelectionLength;
			// For example, text "ab«Level»c" with start 2 and length 7 becomes "ab" + newText +
			// "c"; a span running past the end of the text makes Substring throw.
			string tmpStr = aText.Text.Substring(0, startPos) + newText + aText.Text.Substring(startPos + length);
			aText.Text = tmpStr;
			// The selection is restored by index, so if newText differs in length from the span,
			// it may now cover shifted characters.
			aText.SelectionStart = savedPos;
			aText.SelectionLength = savedLength;
		}

		public void highLight(IARichText.IARichText aText)
		{
			int savedPos = aText.SelectionStart;
			int savedLength = aText.SelectionLength;
			aText.Select(p_start, p_length);
			aText.SelectionBackColor = System.Drawing.Color.Lime;
			aText.SelectionColor = System.Drawing.Color.Black;
			aText.SelectionStart = savedPos;
			aText.SelectionLength = savedLength;
			// A null myParent throws here, after the coloring has already been applied.
			myParent.itemsHighlighted = true;
			p_highLighted = true;
		}
		
		public bool highLighted
		{
			get
			{
				return p_highLighted;
			}
			set
			{
				p_highLighted = value;
			}
		}
		
		public IADroper myParent
		{
			get
			{
				return p_myParent;
			}
			set
			{
				p_myParent = value;
			}
		}
	}
}
