using System;

namespace Bellatec.ServiceReport.BusinessLayer
{
    /// <summary>
    /// Base for business objects that track unsaved edits. The flag is only changed through
    /// MarkDirty and MarkClean, so every change raises IsDirtyChanged.
    /// </summary>
    abstract class BusinessBase
    {
        /// <summary>
        /// declared mblnIsDirty member variable to track any value change in the model
        /// based on this user will prompt for save if the model is edited.
        /// </summary>
        private bool mblnIsDirty;

        /// <summary>
        /// Indicates whether the object has changes that are not yet saved.
        /// </summary>
        public virtual bool IsDirty
        {
            get { return mblnIsDirty; }
        }

        /// <summary>
        /// declared a event handler to hold tags to be updated when the model changes.
        /// </summary>
        public event EventHandler IsDirtyChanged;

        /// <summary>
        /// Raises IsDirtyChanged whenever the dirty state is set or cleared.
        /// </summary>
        protected virtual void OnIsDirtyChanged()
        {
            // Checked so the event is not raised when nobody has subscribed.
            if (IsDirtyChanged != null)
            {
                IsDirtyChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Call this when something in the object changes to signal
        /// that it is out of sync with the DB
        /// </summary>
        public void MarkDirty()
        {
            mblnIsDirty = true;
            // Raised even when the flag already held true, so listeners can get repeated
            // notifications for one edit session.
            OnIsDirtyChanged();
        }

        /// <summary>
        /// Call this when the object is saved to signal now in sync
        /// </summary>
        public void MarkClean()
        {
            mblnIsDirty = false;
            OnIsDirtyChanged();
        }
    }
}
