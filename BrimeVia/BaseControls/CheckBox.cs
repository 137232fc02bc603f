/*
 * Check box whose constructor switches the font to Verdana, keeping the inherited point size.
 */
using System.Windows.Forms;
using System.Drawing;

namespace BrimeVia.BaseControls
{
    public class CheckBox : System.Windows.Forms.CheckBox
    {
        public CheckBox()
            : base()
        {
            Font = new Font("Verdana", this.Font.SizeInPoints);
        }


    }


}
