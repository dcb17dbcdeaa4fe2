using System.Linq;
using System.Windows.Forms;

namespace LibExpeDataUI
{
    /// <summary>
    /// Extension methods for the Windows Menu System
    /// </summary>
    static class FormUtilExtensions
    {
        /// <summary>
        /// Extesion method to search for a child ToolStripMenuItem with the 
        /// specified name
        /// </summary>
        /// <param name="parent">
        /// The parent menu object
        /// </param>
        /// <param name="child">
        /// The name of the child menu
        /// </param>
        /// <returns>
        /// The child menu object, if found. Returns null otherwise
        /// </returns>
        public static ToolStripMenuItem FindChild(this ToolStripMenuItem parent, string child)
        {
            // Separators and other non-menu entries are skipped by the type filter. The match is
            // on the displayed Text and is case-sensitive and exact, so a caption holding an
            // ampersand mnemonic such as "&File" will not match "File". Only direct children are
            // searched, not deeper levels. If several entries share a caption, the first in
            // collection order wins; none gives null.
            return parent.DropDownItems
                    .Cast<ToolStripItem>()
                    .Where(x => x is ToolStripMenuItem)
                    .Cast<ToolStripMenuItem>()
                    .Where(x => x.Text == child)
                    .FirstOrDefault();
        }

        /// <summary>
        /// Extension method to create a child ToolStripMenuItem of this parent
        /// </summary>
        /// <param name="parent">
        /// The parent menu/parent control
        /// </param>
        /// <param name="child">
        /// The name of the child menu being added
        /// </param>
        /// <returns>
        /// The newly created ToolStripMenuItem representing the child menu
        /// </returns>
        public static ToolStripMenuItem CreateChild(this ToolStripMenuItem parent, string child)
        {
            // No duplicate check is made, so calling this twice with one caption adds two entries,
            // and FindChild will later return only the first. Use FindChild first when an entry
            // may already exist.
            ToolStripMenuItem retVal = CreateMenuItem(child);
            parent.DropDownItems.Add(retVal);
            return retVal;
        }

        /// <summary>
        /// Extesion method to search for a child ToolStripMenuItem with the 
        /// specified name
        /// </summary>
        /// <param name="parent">
        /// The parent menu object
        /// </param>
        /// <param name="child">
        /// The name of the child menu
        /// </param>
        /// <returns>
        /// The child menu object, if found. Returns null otherwise
        /// </returns>
        public static ToolStripMenuItem FindChild(this MenuStrip parent, string child)
        {
            // Same rules as the ToolStripMenuItem overload: top-level items only, exact
            // case-sensitive match on Text, first match wins, and null when none matches.
            return parent.Items
                    .Cast<ToolStripItem>()
                    .Where(x => x is ToolStripMenuItem)
                    .Cast<ToolStripMenuItem>()
                    .Where(x => x.Text == child)
                    .FirstOrDefault();
        }

        /// <summary>
        /// Extension method to create a child ToolStripMenuItem of this parent
        /// </summary>
        /// <param name="parent">
        /// The parent menu/parent control
        /// </param>
        /// <param name="child">
        /// The name of the child menu being added
        /// </param>
        /// <returns>
        /// The newly created ToolStripMenuItem representing the child menu
        /// </returns>
        public static ToolStripMenuItem CreateChild(this MenuStrip parent, string child)
        {
            ToolStripMenuItem retVal = CreateMenuItem(child);
            parent.Items.Add(retVal);
            return retVal;
        }

        /// <summary>
        /// Helper function to create a ToolStripMenuItem with the specified name
        /// </summary>
        /// <param name="name">
        /// The name for the ToolStripMenuItem
        /// </param>
        /// <returns>
        /// The newly created ToolStripMenuItem
        /// </returns>
        static ToolStripMenuItem CreateMenuItem(string name)
        {
            // The name becomes the item's displayed Text, which is the value FindChild compares
            // against.
            return new ToolStripMenuItem(name);
        }
    }
}
