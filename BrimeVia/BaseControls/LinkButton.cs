/*
 * Link label used as a button: Verdana font, transparent background, and one HTML colour for both
 * plain and link text.
 */
using System.Windows.Forms;
using System.Drawing;


namespace BrimeVia.BaseControls
{
    public class LinkButton : System.Windows.Forms.LinkLabel
    {
        public LinkButton()
            : base()
        {
            Font = new Font("Verdana", this.Font.SizeInPoints);
            BackColor = Color.Transparent;
            ForeColor = ColorTranslator.FromHtml("#E2700A");
            LinkColor = ColorTranslator.FromHtml("#E2700A");
            
        }
    }

}
