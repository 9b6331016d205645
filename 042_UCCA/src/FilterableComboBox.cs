/*
 * A WinForms ComboBox that narrows its drop-down to items whose ToString() contains the typed
 * text, ignoring case. AllItems holds the full set, filteredItems the current matches and
 * lastFilter the text those matches were computed from, while Items, the list actually shown, is
 * rebuilt or trimmed to mirror filteredItems. Callers should fill it through AddRange rather than
 * Items, because any text change rebuilds Items from AllItems.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Forms;

namespace UCCA
{
    public class FilterableComboBox : ComboBox
    {
        /// <summary>
        /// Full unfiltered set; the reference is get-only but the contents change through AddRange
        /// and Clear.
        /// </summary>
        public Collection<object> AllItems { get; }

        /// <summary>
        /// Null until AddRange runs and again after Clear; the incremental branch of OnTextUpdate
        /// checks for null and otherwise falls back to a full rescan.
        /// </summary>
        private List<object> filteredItems;
        /// <summary>
        /// Compared with new text to decide whether trimming the current matches is enough.
        /// </summary>
        private string lastFilter = "";

        /// <summary>
        /// Drops the match list so the next typed text rescans from scratch; lastFilter is left as
        /// it was.
        /// </summary>
        public void Clear()
        {
            Items.Clear();
            AllItems.Clear();
            filteredItems = null;
        }

        /// <summary>
        /// A null argument adds nothing but still resets the matches to the whole of AllItems and
        /// shows every item, discarding any active filter.
        /// </summary>
        public void AddRange(ICollection<object> items)
        {
            if(items != null)
            {
                foreach(object obj in items)
                {
                    AllItems.Add(obj);
                }
            }

            filteredItems = new List<object>(AllItems);

            Items.Clear();
            Items.AddRange(AllItems.ToArray());
        }

        public FilterableComboBox() : base()
        {
            AllItems = new Collection<object>();
            DropDownClosed += FilterableComboBox_DropDownClosed;
        }

        /// <summary>
        /// Reading Text may throw ArgumentOutOfRangeException; strSelectedtext then still holds
        /// lastFilter, and the first match containing it is selected, e.g. lastFilter "ab" with
        /// matches {"Cab","Abe"} selects index 0, while no match gives -1 and clears the selection.
        /// </summary>
        private void FilterableComboBox_DropDownClosed(object sender, EventArgs e)
        {
            string strSelectedtext = lastFilter;
            try
            {
                strSelectedtext = Text;
            }
            catch (ArgumentOutOfRangeException)
            {
                // This is fine - if this occurs it simply means no item matches the selected filter
                // We can find the index of an item that contains the selected filter
                SelectedIndex = filteredItems.FindIndex(o => o.ToString().IndexOf(strSelectedtext, StringComparison.OrdinalIgnoreCase) > -1);
            }
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (e != null)
            {
                switch (e.KeyCode)
                {
                    // With nothing selected, Up jumps to the last entry and Down to the first;
                    // base.OnKeyDown still runs for every key.
                    case Keys.Up:

                        if (SelectedIndex == -1 && Items.Count > 0)
                        {
                            SelectedIndex = Items.Count - 1;
                        }

                        break;

                    case Keys.Down:

                        if (Items.Count > 0 && SelectedIndex == -1)
                        {
                            SelectedIndex = 0;
                        }

                        break;

                    // Enter raises SelectionChangeCommitted directly, before the base key
                    // handling.
                    case Keys.Return:
                        OnSelectionChangeCommitted(new EventArgs());
                        break;
                    default:
                        break;
                }
            }

            base.OnKeyDown(e);
        }

        protected override void OnTextUpdate(EventArgs e)
        {
            string strFilterText = Text;

            // Empty text restores the full list, turns IntegralHeight back on and resets
            // lastFilter, returning before the drop-down logic below.
            if (string.IsNullOrEmpty(strFilterText))
            {
                filteredItems = new List<object>(AllItems);
                Items.Clear();
                Items.AddRange(filteredItems.Cast<object>().ToArray());
                IntegralHeight = true;
                lastFilter = "";
                base.OnTextUpdate(e);
                return;
            }
            else if (filteredItems != null && strFilterText.Length > lastFilter.Length && strFilterText.StartsWith(lastFilter, StringComparison.OrdinalIgnoreCase))
            {
                //Remove items which do not fit search pattern anymore
                for (int i = filteredItems.Count - 1; i >= 0; i--)
                {
                    // Only reached when the new text extends the old one, e.g. "ab" to "abc":
                    // anything failing "ab" also fails "abc", so trimming existing matches equals
                    // a full rescan, and walking backwards keeps earlier indices valid after
                    // RemoveAt.
                    object o = filteredItems[i];
                    if (o.ToString().IndexOf(strFilterText, StringComparison.OrdinalIgnoreCase) == -1)
                    {
                        filteredItems.RemoveAt(i);
                        Items.Remove(o);
                    }
                }
            }
            else
            //check all items again
            {
                // Deletions or edits that are not extensions, e.g. "abc" to "ab" or "ab" to "xb",
                // may re-admit items, so matches are rebuilt from AllItems.
                filteredItems = new List<object>(AllItems.Where(a => a.ToString().IndexOf(strFilterText, StringComparison.OrdinalIgnoreCase) > -1));
                Items.Clear();
                Items.AddRange(filteredItems.Cast<object>().ToArray());
            }

            lastFilter = strFilterText;

            // The drop-down is opened only when something matches; with no matches the list stays
            // as it is.
            if (filteredItems.Count > 0)
            {
                IntegralHeight = false;
                DroppedDown = true;
                Text = strFilterText;
                Cursor.Current = Cursors.Default;
            }

            // Moves the caret to the end of the typed text so further typing keeps appending.
            SelectionStart = strFilterText.Length;
            base.OnTextUpdate(e);
        }
    }
}
