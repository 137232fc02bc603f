/*
 * Label using Verdana at the inherited size, with a transparent background so the parent shows
 * through.
 */
using System.Windows.Forms;
using System.Drawing;

namespace BrimeVia.BaseControls
{
    public class Label : System.Windows.Forms.Label
    {
        public Label()
            : base()
        {
            Font = new Font("Verdana", this.Font.SizeInPoints);
            BackColor = Color.Transparent;
        }

    }


}
