/*
 * Marks a span of rich text by start position and length, and can paint that span yellow or lime
 * or splice new text over it. Each of those calls saves the control's selection first and restores
 * it afterwards. highLight also sets itemsHighlighted on myParent, so myParent must be assigned
 * before it is called. respondsTo holds any object and is not read here.
 */
using System;
using IARichText;
using IAEngine;
using System.Windows.Forms;
using System.Drawing;

namespace TalteTo
{
    public class IADropTarget
    {
        int p_start;
        int p_length;
        Object p_respondsTo;
        bool p_highLighted = false;
        IADroper p_myParent;

        public IADropTarget()
        {
        }
        public int startPos
        {
            get { return p_start; }
            set { p_start = value; }
        }
        public int length
        {
            get { return p_length; }
            set { p_length = value; }
        }
        public Object respondsTo
        {
            get { return p_respondsTo; }
            set { p_respondsTo = value; }
        }



        public void lightUp(IARichText.IARichText aText)
        {
            // The selection is saved so that selecting the span to paint it leaves the user's
            // selection where it was.
            int A = aText.SelectionStart;
            int B = aText.SelectionLength;

            aText.Select(p_start, p_length);
            aText.SelectionBackColor = Color.Yellow;
            aText.SelectionColor = Color.Black;

            aText.SelectionStart = A;
            aText.SelectionLength = B;
        }

        public void replaceText(IARichText.IARichText aText, string newText)
        {
            int A = aText.SelectionStart;
            int B = aText.SelectionLength;
            string temp;

            // The span is cut out and newText is put in its place. startPos plus length must lie
            // within Text, or Substring throws. For example, "abcdef" with start 2, length 3 and
            // newText "X" gives "abXf".
            temp = aText.Text.Substring(0, startPos) + newText + aText.Text.Substring(startPos + length);
            aText.Text = temp;
            aText.SelectionStart = A;
            aText.SelectionLength = B;
        }


        public void highLight(IARichText.IARichText aText)
        {
            int A = aText.SelectionStart;
            int B = aText.SelectionLength;

            aText.Select(p_start, p_length);
            aText.SelectionBackColor = Color.Lime;
            aText.SelectionColor = Color.Black;

            aText.SelectionStart = A;
            aText.SelectionLength = B;

            // This fails if myParent is null. It records on the owner that at least one target is
            // highlighted.
            myParent.itemsHighlighted = true;
            p_highLighted = true;
        }
        public bool highLighted
        {
            get { return p_highLighted; }
            set { p_highLighted = value; }
        }
        public IADroper myParent
        {
            get { return p_myParent; }
            set { p_myParent = value; }
        }
    }
}
