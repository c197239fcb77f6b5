using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace TelneRel.Logger
{
    /// <summary>
    /// A binding list that a grid sorts by a column: by the values of the property bound to it.
    /// </summary>
    public class SortableBindingList<T> : BindingList<T>
    {
        private bool _sorted;
        private ListSortDirection _direction;
        private PropertyDescriptor _property;

        public SortableBindingList() { }

        public SortableBindingList(IList<T> list) : base(new List<T>(list)) { }

        protected override bool SupportsSortingCore { get { return true; } }
        protected override bool IsSortedCore { get { return _sorted; } }
        protected override ListSortDirection SortDirectionCore { get { return _direction; } }
        protected override PropertyDescriptor SortPropertyCore { get { return _property; } }

        protected override void ApplySortCore(PropertyDescriptor prop, ListSortDirection direction)
        {
            List<T> items = (List<T>)Items;
            List<T> sorted = direction == ListSortDirection.Ascending
                ? items.OrderBy(i => prop.GetValue(i), Comparer<object>.Default).ToList()
                : items.OrderByDescending(i => prop.GetValue(i), Comparer<object>.Default).ToList();
            items.Clear();
            items.AddRange(sorted);
            _property = prop;
            _direction = direction;
            _sorted = true;
            OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        protected override void RemoveSortCore()
        {
            _sorted = false;
            _property = null;
        }
    }
}
