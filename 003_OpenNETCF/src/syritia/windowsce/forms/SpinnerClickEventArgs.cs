using System;

namespace syritia.windowsce.forms
{
    /// <summary>
    /// The event args used when the Spinner.SpinnerClick EventHandler fires.
    /// </summary>
    /// <remarks>
    /// This class contains an overriden constructor that allows client code
    /// to set the Forward parameter on one of its instances. This parameter
    /// drives whether or not the subsequent call to Spinner.Spin makes it spin 
    /// in a 'forward' or 'reverse' direction.
    /// </remarks>
    public class SpinnerClickEventArgs : EventArgs
    {
        /// <summary>
        /// Drives the direction that the spinner will turn.
        /// Passed over to the Spinner.Forward property.
        /// </summary>
        private bool forward;
        /// <summary>
        /// Initialization constructor used by client code to set
        /// the object's forward parameter. It tells SpinUp and SpinDown
        /// which direction to go.
        /// </summary>
        /// <param name="forward">boolean to set direction.</param>
        public SpinnerClickEventArgs(bool forward)
        {
            this.forward = forward;
        }
        /// <summary>
        /// The Forward property returns a boolean that indicates whether or not
        /// the spinner turns in the forward direction.
        /// </summary>
        public bool Forward
        {
            get
            {
                return this.forward;
            }
        }

    }
}
