using System;
using System.Collections.ObjectModel;

namespace Talbenor.GisLink.Common.Utility.Misc
{
    /// <summary>
    /// A list that raises ItemAdded after each item is added, so observers can follow a log as it
    /// grows.
    /// </summary>
    public class EventedList<T> : Collection<T>
    {
        public event EventHandler<ListChangedEventArgs<T>> ItemAdded;

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            ItemAdded.SafeInvoke(this, new ListChangedEventArgs<T>(index, item));
        }

        public class ListChangedEventArgs<TItem> : EventArgs
        {
            public ListChangedEventArgs(int index, TItem item)
            {
                Index = index;
                Item = item;
            }

            public int Index { get; private set; }
            public TItem Item { get; private set; }
        }
    }
}
