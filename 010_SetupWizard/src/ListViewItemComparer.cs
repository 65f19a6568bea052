/*
 * Orders ListView items by the text of one subitem column (column 0 by default), using
 * string.Compare; an item lacking that column throws.
 */
using System.Collections;
using System.Windows.Forms;

namespace SetupWizard
{   
   public class ListViewItemComparer : IComparer
   {
      private int ColumnIndex;
      public ListViewItemComparer()
      {
          ColumnIndex = 0;
      }
      public ListViewItemComparer(int columnIndex)
      {
         ColumnIndex = columnIndex;
      }
      public int Compare(object x, object y)
      {
         return string.Compare(((ListViewItem)x).SubItems[ColumnIndex].Text,
            ((ListViewItem)y).SubItems[ColumnIndex].Text);
      }
   }
}
