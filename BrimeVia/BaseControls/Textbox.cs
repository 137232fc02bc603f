/*
 * Text box whose constructor sets Verdana at the inherited point size.
 */
using System.Windows.Forms;
using System.Drawing;

namespace BrimeVia.BaseControls
{
    public class Textbox : System.Windows.Forms.TextBox
    {

        public Textbox()
            : base()
        {
            Font = new Font("Verdana", this.Font.SizeInPoints);
        }

    }

}
