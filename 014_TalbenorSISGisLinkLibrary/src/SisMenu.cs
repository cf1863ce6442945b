/*
 * Shared base for the context menu and its items, each owning a MenuItemCollection of child
 * SisMenuItem objects. The collection keeps every child's parent link in step with its place in
 * the list, and it registers or unregisters the child's whole subtree with the host as the child
 * is inserted or removed. GetContextMenu returns null here; SisContextMenu returns itself and
 * SisMenuItem asks its parent, so a lookup from any item climbs to the root.
 */
using System;
using System.Collections;

namespace Talbenor.SIS.GisLink.Library
{
    public abstract class SisMenu 
    {
        private MenuItemCollection m_items;

        protected SisMenu()
        {
            m_items = new MenuItemCollection(this);
        }

        public virtual SisContextMenu GetContextMenu()
        {
            return null;
        }

        public Boolean IsParent
        {
            get { return ((m_items != null) && (m_items.Count > 0)); }
        }

        public MenuItemCollection MenuItems
        {
            get { return this.m_items; }
        }


        public sealed class MenuItemCollection : IList
        {
            private SisMenu m_menu;
            private ArrayList m_arItems;

            internal MenuItemCollection(SisMenu inMenu)
                : base()
            {
                m_arItems = new ArrayList();

                m_menu = inMenu;
            }

            public SisMenuItem Add(String caption)
            {
                SisMenuItem result = new SisMenuItem(caption);
                this.Add(result);
                return result;
            }

            public SisMenuItem Add(String caption, SisClickHandler onClick)
            {
                SisMenuItem result = new SisMenuItem(caption, onClick);
                this.Add(result);
                return result;
            }

            /// <summary>
            /// The new item is added before its children, so each child is then inserted, and
            /// registered, under an item that already has a parent.
            /// </summary>
            public SisMenuItem Add(String caption, SisMenuItem[] items)
            {
                SisMenuItem result = new SisMenuItem(caption);
                this.Add(result);
                result.MenuItems.AddRange(items);
                return result;
            }

            /// <summary>
            /// Returns the requested index, not a computed position; Insert rejects values outside
            /// 0 to Count.
            /// </summary>
            public int Add(int index, SisMenuItem item)
            {
                Insert(index, item);
                return index;
            }

            public void AddRange(SisMenuItem[] items)
            {
                foreach (SisMenuItem item in items)
                    this.Add(item);
            }

            public bool IsReadOnly
            {
                get { return m_arItems.IsReadOnly; }
            }

            Object IList.this[int index]
            {
                get
                {
                    return this[index];
                }
                set
                {
                    SisMenuItem item = (SisMenuItem)value;
                    this[index] = item;
                }
            }

            public SisMenuItem this[int index]
            {
                get
                {
                    return (SisMenuItem)m_arItems[index];
                }
                set
                {
                    if (value == null)
                    {
                        throw new ArgumentNullException("index");
                    }

                    // Replacement is a removal followed by an insert, so the old item is
                    // unregistered and loses its parent before the new one is validated and
                    // registered.
                    RemoveAt(index);
                    Insert(index, value);
                }
            }

            public void RemoveAt(int index)
            {
                // Reading through the indexer makes an out-of-range index throw before anything is
                // removed.
                SisMenuItem item = this[index];

                m_arItems.RemoveAt(index);

                try
                {
                    // Unregistering needs the parent link still in place, because the item finds
                    // the host callback by climbing through m_parent.
                    item.UnregisterWithChildren();
                }
                finally
                {
                    // Cleared even when unregistering throws, so the item can be inserted
                    // elsewhere afterwards.
                    item.m_parent = null;
                }
            }

            void IList.Insert(Int32 index, Object value)
            {
                Insert(index, (SisMenuItem)value);
            }

            public void Insert(Int32 index, SisMenuItem value)
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }
                // An item may belong to only one menu at a time, so it must be removed first
                // before it can be moved.
                if (value.m_parent != null)
                {
                    throw new ArgumentException("SisMenuItem already has a parent", "value");
                }

                // Index may equal Count, which appends.
                if ((index < 0) || (index > m_arItems.Count))
                {
                    throw new ArgumentOutOfRangeException("index");
                }

                // The parent must be set before registering, since RegisterWithChildren finds the
                // application through it.
                value.m_parent = m_menu;

                try
                {
                    value.RegisterWithChildren();
                }
                catch (Exception)
                {
                    // On failure the parent link is undone and the list is left unchanged, because
                    // the item is stored only after registration.
                    value.m_parent = null;
                    throw;
                }

                this.m_arItems.Insert(index, value);
            }

            void IList.Remove(Object value)
            {
                Remove((SisMenuItem)value);
            }

            public void Remove(SisMenuItem value)
            {
                Int32 index = m_arItems.IndexOf(value);
                // An item not in the list gives -1, and RemoveAt then throws
                // ArgumentOutOfRangeException.
                RemoveAt(index);
            }

            Boolean IList.Contains(Object value)
            {
                return Contains((SisMenuItem)value);
            }

            public Boolean Contains(SisMenuItem value)
            {
                return (m_arItems.Contains(value));
            }

            public void Clear()
            {
                // Removes from the end so that earlier indexes stay valid; each removal
                // unregisters that item's subtree.
                for (Int32 index = (m_arItems.Count - 1); index >= 0; --index)
                {
                    RemoveAt(index);
                }
            }

            Int32 IList.IndexOf(Object value)
            {
                return IndexOf((SisMenuItem)value);
            }

            public Int32 IndexOf(SisMenuItem value)
            {
                return (m_arItems.IndexOf(value));
            }

            Int32 IList.Add(Object value)
            {
                return Add((SisMenuItem)value);
            }

            public Int32 Add(SisMenuItem value)
            {
                Int32 index = m_arItems.Count;
                Insert(index, value);
                return index;
            }

            public Boolean IsFixedSize
            {
                get { return m_arItems.IsFixedSize; }
            }

            public Boolean IsSynchronized
            {
                get { return m_arItems.IsSynchronized; }
            }

            public Int32 Count
            {
                get { return m_arItems.Count; }
            }

            public void CopyTo(Array array, Int32 index)
            {
                m_arItems.CopyTo(array, index);
            }

            public Object SyncRoot
            {
                get { return m_arItems.SyncRoot; }
            }

            /// <summary>
            /// The enumerator comes from the ArrayList, so inserting or removing items while
            /// iterating throws InvalidOperationException.
            /// </summary>
            public IEnumerator GetEnumerator()
            {
                return m_arItems.GetEnumerator();
            }
        }
    }
}
