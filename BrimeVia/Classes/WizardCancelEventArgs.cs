using System.ComponentModel;
using BrimeVia.BaseControls;

namespace BrimeVia.Classes
{
	/// <summary>
	/// Extends CancelEventArgs, so a handler can set Cancel while reading the two step indexes
	/// stored here.
	/// </summary>
	public class WizardCancelEventArgs : CancelEventArgs
	{
        private int _SelectedIndexBeforeStepChange;
        /// <summary>
        /// Both index properties store whatever int they are given, negatives included, with no
        /// range check.
        /// </summary>
        public int SelectedIndexBeforeStepChange
        {
            get { return _SelectedIndexBeforeStepChange; }
            set { _SelectedIndexBeforeStepChange = value; }
        }

        private int _SelectedIndexAfterStepChange;
        public int SelectedIndexAfterStepChange
        {
            get { return _SelectedIndexAfterStepChange; }
            set { _SelectedIndexAfterStepChange = value; }
        }
	}
}
