using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace LANNONOR.LOGic.BandMap
{
    /// <summary>
    /// Provides a generic collection that supports data binding and additionally supports sorting. 
    /// See http://msdn.microsoft.com/en-us/library/ms993236.aspx
    /// </summary>
    /// <typeparam name="T">The type of elements in the list.</typeparam> 
    public abstract class SortableBindingList<T> : BindingList<T> where T : class
    {
        private bool _isSorted;
        private ListSortDirection _sortDirection;
        private PropertyDescriptor _sortProperty;

        // First, tell the BindingList that we override sorting, 
        // by reporting true for SupportsSortingCore.

        protected override bool SupportsSortingCore
        {
            get { return true; }
        }

        /// <summary>
        /// Subclasses supply a single comparison. It may ignore prop, as SortableSpots does.
        /// </summary>
        protected abstract Comparison<T> GetSortComparer(PropertyDescriptor prop);

        // The real work of setting the sorting takes place here:
        // reorder the list and then store the sorted state and the sort
        // direction and property, so the UI can reflect the sort settings.

        protected override bool IsSortedCore
        {
            get { return _isSorted; }
        }

        protected override ListSortDirection SortDirectionCore
        {
            get { return _sortDirection; }
        }

        protected override PropertyDescriptor SortPropertyCore
        {
            get { return _sortProperty; }
        }

        /// <summary>
        /// Clears the property and reset the direction. _isSorted and the item order stay as they
        /// are.
        /// </summary>
        protected override void RemoveSortCore()
        {
            _sortProperty = null;
            _sortDirection = ListSortDirection.Ascending;
        }

        protected override void ApplySortCore(
            PropertyDescriptor prop,
            ListSortDirection direction)
        {
            // A BindingList built with the default constructor keeps its Items in a List<T>, which
            // gives direct access to Sort and Reverse.
            List<T> list = Items as List<T>;
 
            // see if we know how to sort the property type
            if (prop.PropertyType.GetInterface("IComparable") != null)
            {
               Comparison<T> sortComparer = GetSortComparer(prop);

                // List.Sort is unstable, so spots on equal frequencies may swap places. Descending
                // order is the ascending result reversed.
                list.Sort(sortComparer);

               if (direction == ListSortDirection.Descending)
                    list.Reverse();
            }
            _isSorted = true;
            _sortProperty = prop;
            _sortDirection = direction;
            OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }
    }
}
