/*
 * Reads card data through a modal capture form and parses it. CaptureData wires
 * c_DeviceDataCaptured to the form's event, which stores the raw string in f_dataCaptured; Data,
 * MaskedCardNumber and ExpirationDate all read that field, so they give null or empty results
 * until a capture has delivered data.
 */
using System;
using System.Windows.Forms;
using BrimeVia.BaseForms.DeviceCaptureForms;

namespace BrimeVia.CaptureDevices
{
    public class Device1 : DeviceCL.IDevice
    {
        /// <summary>
        /// Raw capture from the form; null until the event fires, replaced on each capture.
        /// </summary>
        private string f_dataCaptured;

        public Device1()
        {
            //does nothing
        }
        public string DeviceID()
        {
            return "1";
        }
        public string DeviceName()
        {
            return "Clear Text Card Reader";
        }
        public int CaptureData()
        {
            using (CaptureGeneralDevice aGeneralDeviceForm = new CaptureGeneralDevice())
            {
                aGeneralDeviceForm.DeviceDataCaptured += new BrimeVia.BaseForms.d_DeviceCaptureEventHandler(c_DeviceDataCaptured);
                // Returns 0 only when the dialog closes with OK; Cancel and every other result
                // give 1.
                switch (aGeneralDeviceForm.ShowDialog())
                {
                    case System.Windows.Forms.DialogResult.OK:
                        return 0;
                    case System.Windows.Forms.DialogResult.Cancel:
                        return 1;
                    default:
                        return 1;
                }
            }

        }
        public string Data()
        {
            return f_dataCaptured;
        }


        public string MaskedCardNumber()
        {
            string ccnumber = string.Empty;
            if (f_dataCaptured != null && f_dataCaptured.Contains("%B"))
            {
                int endOfCCIndex = f_dataCaptured.IndexOf("^");
                // Keeps everything up to and including the first '^', then strips "%B"; with no
                // '^' this is empty and the result is an empty string.
                string cardnumber = f_dataCaptured.Substring(0, endOfCCIndex + 1);
                cardnumber = cardnumber.Replace("%B", string.Empty);
                // Stops before the last character, dropping the trailing '^', and shows only the
                // last four digits: "%B4111111111111111^" gives twelve X's then "1111".
                for (int i = 0; i < cardnumber.Length - 1; i++)
                {
                    if (i < cardnumber.Length - 1 - 4)
                    {
                        ccnumber = ccnumber + "X";

                    }
                    else
                    {
                        ccnumber = ccnumber + cardnumber[i];
                    }
                }
            }

            return ccnumber;
        }



        public string ExpirationDate()
        {
            string ccExpirationDate = string.Empty;
            // Returns the four characters after the second '^' (track 1's YYMM). Without "%B" or
            // that '^' the result is empty.
            if (f_dataCaptured != null && f_dataCaptured.Contains("%B"))
            {
                int endOfNameIndex = f_dataCaptured.IndexOf("^", f_dataCaptured.IndexOf("^") + 1);
                if (endOfNameIndex >= 0)
                    ccExpirationDate = f_dataCaptured.Substring(endOfNameIndex + 1, 4);
            }
            return ccExpirationDate;
        }

        /// <summary>
        /// Wired in CaptureData; stores the captured text for later reads.
        /// </summary>
        private void c_DeviceDataCaptured(string dataCapture)
        {
            f_dataCaptured = dataCapture;
        }
    }
}
