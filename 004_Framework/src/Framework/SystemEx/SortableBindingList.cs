/*
 * A BindingList that can be sorted by a bound property or by whole items, and that routes inserts,
 * sets, removes and clears through a synchronization context so those changes and their
 * ListChanged events run on that context's thread. Setting SynchronizationContext from the UI
 * thread wraps it in a SynchronizationContextBase; until then, mutations run inline on the calling
 * thread. ApplySortCore reorders the underlying list in place and then raises a single Reset
 * notification, while RemoveSortCore only clears the sort state without moving items.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using Framework.SystemEx;

namespace Framework.SystemEx
{
    [Serializable()]
    public class SortableBindingList<TItem> : BindingList<TItem>
    {
        /// <summary>
        /// Holds the marshalling helper used by the mutation overrides; the default constructor
        /// installs one with no context, so calls run inline.
        /// </summary>
        [NonSerialized()]
        private ISynchronizationContext mSyncCtx;

        /// <summary>
        /// Assign SynchronizationContext.Current from within the UI thread.
        /// </summary>
        public SynchronizationContext SynchronizationContext
        {
            get { return ((mSyncCtx != null) ? mSyncCtx.SynchronizationContext : null); }
            // Each assignment replaces the helper; assigning null makes later mutations run
            // directly on the caller's thread again.
            set { mSyncCtx = new SynchronizationContextBase(value); }
        }

        private volatile bool mIsSorted;
        [NonSerialized()]
        private volatile PropertyDescriptor mSortProperty;
        [NonSerialized()]
        private volatile ListSortDirection mSortDirection;
        private readonly IComparer mSortComparer;
        private readonly IComparer<TItem> mGenericComparer;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SortableBindingList()
        {
            mSyncCtx = new SynchronizationContextBase(null);
            mGenericComparer = null;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="generalComparer">General comparer.</param>
        public SortableBindingList(IComparer<TItem> generalComparer = null) : this()
        {
            mGenericComparer = generalComparer;
        }

        protected override void ClearItems()
        {
            mSyncCtx.ExecuteSend(() => base.ClearItems());
        }

        protected override void InsertItem(int index, TItem item)
        {
            // IndexedItem bundles index and item into the single state argument that ExecuteSend
            // carries through the context; Send blocks until the base insert has run and raised
            // ListChanged on the context's thread.
            mSyncCtx.ExecuteSend<IndexedItem<int, TItem>>(a => base.InsertItem(a.index, a.item), new IndexedItem<int, TItem>(index, item));
        }

        protected override void RemoveItem(int index)
        {
            // base.RemoveItem matches Action<int>, so the generic overload carries the index as
            // its state.
            mSyncCtx.ExecuteSend(base.RemoveItem, index);
        }

        protected override void SetItem(int index, TItem item)
        {
            mSyncCtx.ExecuteSend<IndexedItem<int, TItem>>(a => base.SetItem(a.index, a.item), new IndexedItem<int, TItem>(index, item));
        }

        /// <summary>
        /// Synchronized locks the instance, so the Contains check and the Add cannot interleave
        /// with another AddDistinct call; an item already present by default equality returns false
        /// and leaves the list unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public bool AddDistinct(TItem item)
        {
            if (!base.Contains(item))
            {
                // Add goes through the InsertItem override, so it is marshalled like any other
                // insert.
                base.Add(item);
                return true;
            }

            return false;
        }

        protected override void ApplySortCore(
            PropertyDescriptor propertyDescriptor,
            ListSortDirection direction)
        {
            mSortProperty = propertyDescriptor;
            mSortDirection = direction;

            // Sorting works on the wrapped list in place, bypassing the InsertItem and SetItem
            // overrides, so no per-item events are raised or marshalled.
            List<TItem> itemsList = this.Items as List<TItem>;

            if (null != itemsList)
            {
                // Lists of zero or one item skip sorting but are still marked sorted and reported
                // with a Reset.
                if (1 < itemsList.Count)
                {
                    // Without a property, whole items are compared: the generic comparer if one
                    // was given, otherwise the items' own default ordering.
                    if (null == mSortProperty)
                    {
                        if (null != mGenericComparer)
                        {
                            itemsList.Sort(mGenericComparer);
                        }
                        else
                        {
                            itemsList.Sort();
                        }

                        // Descending is produced by sorting ascending and then reversing, e.g.
                        // 3,1,2 becomes 1,2,3 and then 3,2,1.
                        if (ListSortDirection.Descending == direction)
                        {
                            itemsList.Reverse();
                        }
                    }
                    else
                    {
                        itemsList.Sort(
                            (x, y) =>
                            {
                                // The modifier flips the sign of each comparison, so one
                                // comparison path serves both directions.
                                int directionModifier =
                                    (ListSortDirection.Ascending == mSortDirection)
                                        ? 1
                                        : -1;

                                // String properties compare ordinally ignoring case, so "apple"
                                // sorts before "Banana"; other property types use
                                // Comparer.DefaultInvariant, which relies on the values
                                // implementing IComparable.
                                int baseCompare;

                                if (null != mSortComparer)
                                {
                                    if (mSortComparer is IPropertyComparer)
                                    {
                                        (mSortComparer as IPropertyComparer).PropertyName =
                                            mSortProperty.Name;
                                    }

                                    baseCompare =
                                        mSortComparer.Compare(
                                            mSortProperty.GetValue(x),
                                            mSortProperty.GetValue(y));
                                }
                                else
                                    baseCompare =
                                        (mSortProperty.PropertyType == typeof(String))
                                            ? StringComparer.OrdinalIgnoreCase.Compare(
                                                mSortProperty.GetValue(x),
                                                mSortProperty.GetValue(y))
                                            : Comparer.DefaultInvariant.Compare(
                                                mSortProperty.GetValue(x),
                                                mSortProperty.GetValue(y));

                                // The checked multiplication throws OverflowException instead of
                                // wrapping, e.g. a descending sort where the comparison returns
                                // int.MinValue.
                                return (checked(directionModifier * baseCompare));

                            });
                    }
                }

                // A Reset with index -1 tells bound controls to reread the whole list after the
                // in-place reorder.
                mIsSorted = true;

                OnListChanged(
                    new ListChangedEventArgs(
                        ListChangedType.Reset,
                        -1));
            }
        }

        protected override void RemoveSortCore()
        {
            mIsSorted = false;
            // Restores the base class defaults, no sort property and ascending direction, without
            // reordering the items.
            mSortProperty = base.SortPropertyCore;
            mSortDirection = base.SortDirectionCore;
        }

        protected override bool IsSortedCore
        {
            get { return mIsSorted; }
        }

        protected override ListSortDirection SortDirectionCore
        {
            get { return mSortDirection; }
        }

        protected override PropertyDescriptor SortPropertyCore
        {
            get { return mSortProperty; }
        }

        protected override bool SupportsSortingCore
        {
            // Reporting support lets IBindingList.ApplySort calls from binding clients reach
            // ApplySortCore.
            get { return true; }
        }
    }
}
