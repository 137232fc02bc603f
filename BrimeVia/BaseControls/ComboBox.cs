/*
 * Base combo box using Verdana at the inherited point size, plus a month picker built on it that
 * lists 01 to 12 and preselects the current month.
 */
using System;
using System.Windows.Forms;
using System.Drawing;


namespace BrimeVia.BaseControls
{
    public class ComboBox : System.Windows.Forms.ComboBox
    {
        public ComboBox()
            : base()
        {
            Font = new Font("Verdana", this.Font.SizeInPoints);
        }
    }


    public class ComboBoxWExpirationMonth : ComboBox
    {
        public ComboBoxWExpirationMonth()
            : base()
        {
            // DesignMode is always false in a constructor; the usage mode tells the designer apart.
            if (System.ComponentModel.LicenseManager.UsageMode != System.ComponentModel.LicenseUsageMode.Designtime)
            {
                for (int month = 1; month <= 12; month++)
                {
                    // The "00" format pads single digits, so month 3 becomes "03", matching the
                    // lookup on the next line.
                    Items.Add(month.ToString("00"));
                }
                SelectedIndex = Items.IndexOf(DateTime.Now.Month.ToString("00"));
            }

        }

    }
}
