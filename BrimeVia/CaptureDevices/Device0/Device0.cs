using BrimeVia.BaseForms.DeviceCaptureForms;
using System;
using System.Windows.Forms;

namespace BrimeVia.CaptureDevices
{
    /// <summary>
    /// Magensa
    /// <para>An implementation of <see cref="DeviceCL.IDevice"/> Interface for a Magensa. </para>
    /// </summary>
    public class Device0 : DeviceCL.IDevice
    {
        /// <summary>
        /// For the data captured.
        /// </summary>
        private string f_dataCaptured = null;

        /// <summary>
        /// Construnct an instance of <see cref="Device0"/> class.
        /// </summary>
        public Device0()
        {
        }

        /// <summary>
        /// Return the Device ID (Device0).
        /// </summary>
        /// <returns>"0".</returns>
        public string DeviceID()
        {
            return "0";
        }

        /// <summary>
        /// Return the Device Name (Device0).
        /// </summary>
        /// <returns>"Magensa".</returns>
        public string DeviceName()
        {
            return "Magensa";
        }

        /// <summary>
        /// Capture the device data.
        /// </summary>
        /// <returns>Retval (Cancel = 1, OK = 0).</returns>
        public int CaptureData()
        {
            int retVal = 0;
            using (CaptureGeneralDevice frm = new CaptureGeneralDevice())
            {
                // The handler is attached before ShowDialog, so the captured data is stored while
                // the dialog is open and Data() can read it once this call returns.
                frm.DeviceDataCaptured += new BaseForms.d_DeviceCaptureEventHandler(c_DeviceDataCaptured);
                // Only OK counts as accepted (0). Cancel and every other dialog result return 1.
                switch (frm.ShowDialog())
                {
                    case DialogResult.OK:
                        retVal = 0;
                        break;
                    case DialogResult.Cancel:
                        retVal = 1;
                        break;
                    default:
                        retVal = 1;
                        break;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Get the device data.
        /// </summary>
        /// <returns>Data from device.</returns>
        public string Data()
        {
            return f_dataCaptured;
        }

        /// <summary>
        /// Retrieves the masked card number from the data; Returns and empty string if no match is found.
        /// </summary>
        /// <returns>Masked credit card number or empty string</returns>
        public string MaskedCardNumber()
        {
            string res = string.Empty;

            // Example Data
            // %B1xxxxxxxxxxxxxxx1^LASTNAME/FIRSTNAME MI^yymm ...
            if (f_dataCaptured != null && f_dataCaptured.Contains("%B"))
            {
                int pos = f_dataCaptured.IndexOf("^");
                // The substring keeps the trailing "^", so the loop below stops one short to leave
                // it out. If there is no "^", IndexOf gives -1 and the result stays empty.
                string number = f_dataCaptured.Substring(0, (pos + 1));
                number = number.Replace("%B", string.Empty);

                // Every digit except the last four becomes "X". For "%B4111111111111111^" the
                // number is 16 digits plus "^", which gives twelve "X" followed by "1111".
                for (int i = 0; i < (number.Length - 1); i++)
                {
                    if (i < ((number.Length - 1) - 4))
                    {
                        res += "X";
                    }
                    else
                    {
                        res += number[i];
                    }
                }
            }

            return res;
        }

        /// <summary>
        /// Retrieves the expiration date from the data; Returns and empty string if no match is found.
        /// </summary>
        /// <returns>Expiration date in YYMM format</returns>
        public string ExpirationDate()
        {
            string res = string.Empty;

            // Example Data
            // %B1xxxxxxxxxxxxxxx1^LASTNAME/FIRSTNAME MI^yymm ...
            if (f_dataCaptured != null && f_dataCaptured.Contains("%B"))
            {
                // Takes the four characters after the second "^", track 1's YYMM; empty without it.
                int pos = f_dataCaptured.IndexOf("^", f_dataCaptured.IndexOf("^") + 1);
                if (pos >= 0)
                    res = f_dataCaptured.Substring(pos + 1, 4);
            }

            return res;
        }

        /// <summary>
        /// Method callback for <see cref="BaseForms.d_DeviceCaptureEventHandler"/> Event Handler.
        /// </summary>
        /// <param name="dataCapture">Data from <see cref="BaseForms"/>.</param>
        private void c_DeviceDataCaptured(string dataCapture)
        {
            // Each capture replaces the previous value. Data, MaskedCardNumber and ExpirationDate
            // all read this field.
            f_dataCaptured = dataCapture;
        }
    }
}
