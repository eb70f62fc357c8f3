/*
 * Default row for KListControl: holds a text and a value and draws the text centred in the
 * rectangle it is given, using the owning list's font. The colour follows the list's ForeColor, or
 * grey while the list is disabled; the Selected flag is stored but does not change drawing.
 */
using System;
using System.Drawing;
namespace DaldeTro
{
    public class KListItem : KListControl.IKListItem
    {
        public KListItem (KListControl parent, string text, object value)
        {
            m_parent = parent;
            m_text = text;
            m_value = value;
            // Centred both ways so the text sits in the middle of its row.
            m_stringFormat.Alignment = StringAlignment.Center;
            m_stringFormat.LineAlignment = StringAlignment.Center;
        }

        //
        // public methods
        //

        public bool Selected
        {
            get { return m_selected; }
            set { m_selected = value; }
        }

        public string Text
        {
            get { return m_text; }
            set { m_text = value; }
        }

        public object Value
        {
            get { return m_value; }
            set { m_value = value; }
        }

        public KListControl Parent
        {
            get { return m_parent; }
            set { m_parent = value; }
        }

        // draw item
        public void Render (Graphics g, Rectangle bounds)
        {
            // Rows with null or empty text draw nothing, leaving the background visible.
            if (!String.IsNullOrEmpty (m_text))
            {
                // The parent must be set before painting, which AddItem always does.
                using (SolidBrush b = new SolidBrush (m_parent.ForeColor))
                {
                    if (m_parent.Enabled)
                    {
                        g.DrawString(m_text, m_parent.Font, b, bounds, m_stringFormat);
                    }
                    else
                    {
                        g.DrawString(m_text, m_parent.Font, Brushes.Gray, bounds, m_stringFormat);

                    }
                }
            }
        }

        //
        // private data
        //
        private KListControl m_parent;
        private string       m_text;
        private object       m_value;
        private StringFormat m_stringFormat = new StringFormat ();

        private bool         m_selected;
    }
}
