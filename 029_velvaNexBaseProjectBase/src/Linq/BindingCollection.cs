/*
 * Adds single-property sorting to a BindingList. ApplySortCore sorts the wrapped List<T> in place
 * with an ObjectPropertyCompare, stores the property and direction that the sort-related
 * properties report, and raises a Reset ListChanged event so bound controls redraw. RemoveSortCore
 * only clears the sorted flag, so items keep the order of the last sort.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace velvaNex.Base.ProjectBase.Linq
{
    public class BindingCollection<T> : BindingList<T>
    {
        /// <summary>
        /// True only after a sort in which Items was a List&lt;T&gt;. IsSortedCore reports it.
        /// </summary>
        bool IsSorted;
        ListSortDirection SortDirection;
        PropertyDescriptor SortProperty;

        // BindingList原本不支持排序，下面重载以实现排序

        protected override bool IsSortedCore
        {
            get
            {
                return IsSorted;
            }
        }

        /// <summary>
        /// Returning true tells binding consumers, such as a DataGridView, that sorting is
        /// available, so they route sort requests to ApplySortCore.
        /// </summary>
        protected override bool SupportsSortingCore
        {
            get
            {
                return true;
            }
        }

        protected override ListSortDirection SortDirectionCore
        {
            get
            {
                return SortDirection;
            }
        }

        protected override PropertyDescriptor SortPropertyCore
        {
            get
            {
                return SortProperty;
            }
        }

        protected override bool SupportsSearchingCore
        {
            get
            {
                return true;
            }
        }

        protected override void ApplySortCore(PropertyDescriptor property,
            ListSortDirection direction)
        {
            // Items is the list that BindingList wraps. If it is not a List<T>, the cast gives
            // null and nothing is sorted, but the property and direction are still recorded below.
            List<T> items = this.Items as List<T>;

            if (items != null)
            {
                ObjectPropertyCompare<T> pc = new ObjectPropertyCompare<T>(property, direction);
                items.Sort(pc);
                IsSorted = true;
            }
            else
            {
                IsSorted = false;
            }
            SortProperty = property;
            SortDirection = direction;
            // An in-place sort moves many items without raising per-item events, so a Reset with
            // index -1 tells bound controls to reload the whole list.
            OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        protected override void RemoveSortCore()
        {
            // The original order is not restored. Only the flag changes before the Reset event.
            IsSorted = false;
            OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        /// <summary>
        /// Lets code sort directly, without going through IBindingList.ApplySort.
        /// </summary>
        public void Sort(PropertyDescriptor property, ListSortDirection direction)
        {
            ApplySortCore(property, direction);
        }
    }

    public class ObjectPropertyCompare<T> : IComparer<T>
    {
        private PropertyDescriptor property;

        private ListSortDirection direction;

        public ObjectPropertyCompare(PropertyDescriptor property, ListSortDirection direction)
        {
            this.property = property;
            this.direction = direction;
        }

        ///   <summary>
        ///   Compares x and y and indicates whether one is less than the other.
        ///   </summary>
        ///   <param   name="x">A instance of T.</param>
        ///   <param   name="y">Another instance of T to compare to.</param>
        ///   <returns>x is less than y.</returns>
        public int Compare(T x, T y)
        {
            // Only the descriptor's Name is used, and the property is looked up on each element's
            // runtime type. x and y must be non-null.
            object xValue = x.GetType().GetProperty(this.property.Name).GetValue(x, null);
            object yValue = y.GetType().GetProperty(this.property.Name).GetValue(y, null);

            int result;
            // Null values sort first; otherwise comparison order is IComparable on x first, then
            // equality, then comparison of the two ToString texts.
            if (xValue == null || yValue == null)
            {
                // Example: x has null and y has 5, which gives -1, so x sorts first.
                result = xValue == null ? (yValue == null ? 0 : -1) : 1;
            }
            else if (xValue is IComparable)
            {
                // yValue is passed as object. For types such as int, CompareTo expects the same
                // type, e.g. 3 against 7 gives a negative result.
                result = ((IComparable)xValue).CompareTo(yValue);
            }
            else if (xValue.Equals(yValue))
            {
                result = 0;
            }
            else
            {
                // Text comparison orders numbers as strings, e.g. "10" sorts before "9".
                result = xValue.ToString().CompareTo(yValue.ToString());
            }
            // If the user specified a descending order.
            if (this.direction == ListSortDirection.Ascending)
            {
                return result;
            }
            else
            {
                // Negating flips the order, e.g. -1 becomes 1.
                return result *= -1;
            }
        }

        public bool Equals(T xWord, T yWord)
        {
            return xWord.Equals(yWord);
        }

        public int GetHashCode(T obj)
        {
            return obj.GetHashCode();
        }
    }
}
