/*
 * Keeps NameValuePair items in a CollectionBase and exposes them to data binding through
 * IBindingList. Each change made through the inherited List wrapper calls back into the
 * On...Complete overrides, which turn it into a ListChanged notification for the subscribers held
 * in onListChanged. The list allows adding and editing but offers no sorting or searching, and
 * those members throw NotSupportedException.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace Bellatec.ServiceReport.Utility
{
    /// <summary>
    /// Summary description for NameValueList.
    /// </summary>
    ///     
    public class NameValueList : CollectionBase, IBindingList
    {
        #region private variable
        /// <summary>
        /// Holds the delegates attached through the ListChanged accessors; it stays null until the
        /// first subscriber, and while it is null OnListChanged raises nothing.
        /// </summary>
        private ListChangedEventHandler onListChanged ; 
        /// <summary>
        /// One shared Reset argument with index -1, reused for every clear rather than built on
        /// each call.
        /// </summary>
        private ListChangedEventArgs resetEvent = new ListChangedEventArgs( ListChangedType.Reset, -1 ) ;

        #endregion
        public NameValueList() : base()
        {
        }

        public NameValuePair this[int index]
        {
            get
            {
                // Unboxes the stored item, so the caller gets a copy; to change an entry, assign a
                // whole pair to the indexer, which raises ItemChanged.
                return ( ( NameValuePair ) List[index] );
            }
            set
            {
                List[index] = value;
            }
        }

        #region functions
        public int Add( NameValuePair value )
        {
            // Returns the new item's position, for example 3 when the list already held three
            // items; the add raises ItemAdded through OnInsertComplete.
            int i = List.Add( value );

            return ( i ) ;
        }

        public void Insert( int index, NameValuePair value )
        {
            List.Insert( index, value ) ;
        }

        public int IndexOf( NameValuePair value )
        {
            // Matching uses the struct's field-by-field Equals, so a pair with the same Name but a
            // different Value is not found and gives -1.
            return ( List.IndexOf( value ) ) ;
        }

        public bool Contains( NameValuePair value )
        {
            return ( List.Contains( value ) ) ;
        }

        /// <summary>
        /// The notification is sent by the base collection after removal, with the index the item
        /// had before removal.
        /// </summary>
        public void Remove( NameValuePair value )
        {
            // The base collection throws ArgumentException if no equal item is present.
            List.Remove( value ) ;
        }

        public void CopyTo( NameValuePair[] array, int index )
        {
            List.CopyTo( array, index ) ;
        }
        #endregion

        #region OnListChanged

        protected virtual void OnListChanged( ListChangedEventArgs ev )
        {
            if( null != onListChanged)
            {
                onListChanged( this, ev ) ;
            }
        }

        protected override void OnClear()
        {
            // Clear calls this before the items are emptied and calls OnClearComplete again
            // afterwards, so subscribers receive Reset twice for each Clear.
            OnClearComplete() ;
        }

        protected override void OnClearComplete()
        {
            OnListChanged( resetEvent ) ;
        }

        protected override void OnInsertComplete( int index, object value )
        {
            OnListChanged( new ListChangedEventArgs( ListChangedType.ItemAdded, index ) ) ;
        }

        protected override void OnRemoveComplete( int index, object value )
        {
            OnListChanged( new ListChangedEventArgs( ListChangedType.ItemDeleted, index ) ) ;
        }

        protected override void OnSetComplete( int index, object oldValue, object newValue )
        {
            // Compares the boxed objects by reference, not by their Name and Value.
            if( oldValue != newValue )
            {
                OnListChanged( new ListChangedEventArgs( ListChangedType.ItemChanged, index ) ) ;                
            }
        }


        #endregion

        #region IBindingList interface implementation

        object IBindingList.AddNew()
        {
            NameValuePair pair = new NameValuePair() ;
            // Adding through List raises ItemAdded for the new empty pair, whose Name and Value
            // are both null.
            int i = List.Add( pair ) ;

            return ( pair ) ;
        }

        bool IBindingList.AllowEdit
        {
            get 
            {
                return ( true ) ;
            }
        }

        bool IBindingList.AllowNew
        {
            get 
            {
                return ( true ) ;
            }
        }

        /// <summary>
        /// Tells bound controls not to offer deletion; Remove and RemoveAt still delete items when
        /// called in code.
        /// </summary>
        bool IBindingList.AllowRemove
        {
            get 
            {
                return ( false ) ;
            }
        }

        // Event to implement and fire
        public event ListChangedEventHandler ListChanged
        {
            add
            {
                onListChanged += value ;
            }

            remove
            {
                onListChanged -= value ;
            }
        }

        /// <summary>
        /// Throws instead of returning false, in the same way as the other sort and index members.
        /// </summary>
        bool IBindingList.IsSorted
        {
            get 
            {
                throw new System.NotSupportedException() ;
            }
        }

        // This one suppported always
        bool IBindingList.SupportsChangeNotification
        {
            get 
            {
                // ListChanged is raised for each add, remove, set and clear made through the List
                // wrapper.
                return ( true ) ;
            }
        }

        bool IBindingList.SupportsSearching
        {
            get 
            {
                return ( false ) ;
            }
        }

        bool IBindingList.SupportsSorting
        {
            get 
            {
                return ( false ) ;
            }
        }

        ListSortDirection IBindingList.SortDirection
        {
            get 
            {
                throw new System.NotSupportedException() ;
            }
        }

        PropertyDescriptor IBindingList.SortProperty
        {
            get 
            {
                throw new System.NotSupportedException() ;
            }
        }

        // Methods
        void IBindingList.AddIndex( PropertyDescriptor property )
        {
            throw new System.NotSupportedException() ;
        }

        void IBindingList.ApplySort( PropertyDescriptor property, ListSortDirection direction )
        {
            throw new System.NotSupportedException() ;
        }

        int IBindingList.Find( PropertyDescriptor property, object key )
        {
            throw new System.NotSupportedException() ;
        }

        void IBindingList.RemoveIndex( PropertyDescriptor property )
        {
            throw new System.NotSupportedException() ;
        }

        void IBindingList.RemoveSort()
        {
            throw new System.NotSupportedException() ;
        }

        #endregion
    }
}
