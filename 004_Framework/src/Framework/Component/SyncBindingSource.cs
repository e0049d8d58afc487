using System.ComponentModel;
using System.Diagnostics;
using System.Threading;
using System.Windows.Forms;


namespace Framework.Component
{
    /// <summary>
    /// Uses a SynchronizationContext to properly signal all BindingList ListChanged Events to the UI Thread.
    /// </summary>
    public class SyncBindingSource : BindingSource
    {
        #region Field
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private readonly SynchronizationContext _syncContext;
        #endregion

        #region Constructor
        /// <summary>
        /// Initializes a new instance of the SyncBindingSource.
        /// </summary>
        public SyncBindingSource()
        {
            // Captures the constructing thread's context, so create this on the UI thread;
            // elsewhere it may be null and events fire on the raising thread.
            _syncContext = SynchronizationContext.Current;
        }


        /// <summary>
        /// Initializes a new instance of the SyncBindingSource.
        /// </summary>
        public SyncBindingSource(IContainer container) : base(container)
        {
            _syncContext = SynchronizationContext.Current;
        }
        #endregion
        #region Property
        /// <summary>
        /// Gets the SynchronizationContext which is the Form thats uses the SyncBindingSource.
        /// </summary>
        public SynchronizationContext SynchronizationContext 
        { 
            get
            {
                return _syncContext;
            }
        }
        #endregion
        #region Event Handling

        /// <summary>
        /// Raises the Windows.Forms.BindingSource.ListChanged event and forces the call to be synchronized on the GUI thread thereby
        /// making data bindnings work on non-gui threads such as a background thread that fires of a query to pull data from a web service.
        /// </summary>
        /// <param name="e">A ListChangedEventArgs that contains the event data.</param>
        protected override void OnListChanged(ListChangedEventArgs e)
        {
            if (this.SynchronizationContext != null)
            {
                try
                {
                    // Send blocks until handlers finish on the UI thread, so the caller cannot
                    // change the list again before they run.
                    this.SynchronizationContext.Send(OnListChanged, e);
                }
                catch
                {
                    // If marshalling or a handler throws, the event is raised again on the calling
                    // thread, and any exception from that is swallowed.
                    try
                    {
                        base.OnListChanged(e);
                    }
                    catch
                    {

                    }
                }
            }
            else
            {
                base.OnListChanged(e);
            }
        }


        /// <summary>
        /// Matches SendOrPostCallback and calls the base method, so the override is not entered
        /// again.
        /// </summary>
        private void OnListChanged(object args)
        {
            base.OnListChanged(args as ListChangedEventArgs);
        }
        #endregion
    }
}
