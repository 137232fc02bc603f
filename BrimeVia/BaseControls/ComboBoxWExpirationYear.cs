/*
 * Combo box of two-digit expiry years from the current year through ten years later, preselecting
 * the current year.
 */
using System;
using System.Windows.Forms;

namespace BrimeVia.BaseControls
{
    public class ComboBoxWExpirationYear : ComboBox
    {
        public ComboBoxWExpirationYear()
            : base()
        {
            // DesignMode is always false in a constructor; the usage mode tells the designer apart.
            if (System.ComponentModel.LicenseManager.UsageMode != System.ComponentModel.LicenseUsageMode.Designtime)
            {
                // The year's last two characters start the range, so a year ending in 07 yields
                // the eleven items "07" to "17".
                for (int year = Convert.ToInt32(DateTime.Now.Year.ToString().Substring(2, 2)); year <= Convert.ToInt32(DateTime.Now.Year.ToString().Substring(2, 2)) + 10; year++)
                {
                    Items.Add(year.ToString("00"));
                }
                SelectedIndex = Items.IndexOf(string.Format("{0:00}", DateTime.Now.Year.ToString().Substring(2, 2)));
            }
        }

        public void AddYearAtTop(string TwoDigitYear)
        {
            // No duplicate check; the text goes before the generated years.
            Items.Insert(0, TwoDigitYear);
        }

    }

}
