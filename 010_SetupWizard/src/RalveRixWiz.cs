using System;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;

/// <summary>
/// Compares two ListViewItems by the text of one column, case-insensitively. It is meant to be set
/// as a ListView's ListViewItemSorter, with SortColumn and Order changed on each column click.
/// </summary>
public class ListViewColumnSorter : System.Collections.IComparer
{
    private int ColumnToSort;
    private System.Windows.Forms.SortOrder OrderOfSort;
    private System.Collections.CaseInsensitiveComparer ObjectCompare;
    
    public ListViewColumnSorter()
    {
        // Initialize the column to '0'
        ColumnToSort = 0;
    
        // Initialize the sort order to 'none'
        OrderOfSort = System.Windows.Forms.SortOrder.None;
    
        // Initialize the CaseInsensitiveComparer object
        ObjectCompare = new System.Collections.CaseInsensitiveComparer();
    }
    
    public int Compare(object x, object y)
    {
        int CompareResult;
        System.Windows.Forms.ListViewItem listviewX;
        System.Windows.Forms.ListViewItem listviewY;
    
        // Cast the objects to be compared to ListViewItem objects
        listviewX = ((System.Windows.Forms.ListViewItem) (x));
        listviewY = ((System.Windows.Forms.ListViewItem) (y));
    
        // Compare the two items
        CompareResult = ObjectCompare.Compare(listviewX.SubItems[ColumnToSort].Text, listviewY.SubItems[ColumnToSort].Text);
    
        // Calculate correct return value based on object comparison
        if (OrderOfSort == System.Windows.Forms.SortOrder.Ascending)
        {
            // Ascending sort is selected, return normal result of compare operation
            return CompareResult;
        }
        else if (OrderOfSort == System.Windows.Forms.SortOrder.Descending)
        {
            // Descending sort is selected, return negative result of compare operation
            return -CompareResult;
        }
        else
        {
            // Return '0' to indicate they are equal
            return 0;
        }
    }
    
    public int SortColumn
    {
        set
        {
            ColumnToSort = value;
        }
        get
        {
            return ColumnToSort;
        }
    }
    
    public System.Windows.Forms.SortOrder Order
    {
        set
        {
            OrderOfSort = value;
        }
        get
        {
            return OrderOfSort;
        }
    }
}


#region HashTable Class

/// <remarks>
/// This class extends the functionality of a Hashtable by using a 
/// case insensitive search.
/// </remarks>
public class HashTable : System.Collections.Hashtable
{

    #region Methods
    /// <summary>
    /// Gets the HashTable value that is related to the specified key.
    /// </summary>
    /// <param name="key"> The specified key.</param>
    /// <remarks> Search an item in a HashTable using a case insensitive search.</remarks>

    public object Item(object key)
    {

        System.Collections.IDictionaryEnumerator enumerator;
        enumerator = GetEnumerator();
        while (enumerator.MoveNext())
        {
            // Each lookup walks every entry, and keys are compared after trimming, so " Foo"
            // matches "foo". If several keys match, the first one in enumeration order wins, and
            // that order is not fixed.
            if (enumerator.Key.ToString().Trim().ToLower() == key.ToString().Trim().ToLower())
            {
                return enumerator.Value;
            }
        }

        // Returning null cannot be told apart from a key whose stored value is null.
        return null;
    }
    #endregion
}
#endregion
