/*
 * Flat, borderless button whose look comes from resource images: the role (primary or secondary)
 * and the length (standard or long) pick the background image and text colour, and the disabled
 * state replaces both with a disabled image and grey text. IsPrimaryButton and
 * SelectedButtonLength store their value and then reassign Enabled, so each change goes through
 * the Enabled setter, which either calls ResetButtonState or applies the disabled look. Enabled
 * hides the base property with new rather than overriding it, so only assignments made through
 * this type run that logic.
 */
using System.Windows.Forms;
using System.Drawing;

namespace BrimeVia.BaseControls
{
    public class Button : System.Windows.Forms.Button
    {



        bool f_IsPrimaryButton;
        ButtonLength f_ButtonLength;

        /// <summary>
        /// Applied only when SelectedButtonLength is set; the constructor stores both sizes but
        /// leaves the control's Size as inherited.
        /// </summary>
        Size f_ButtonSizeStandard;
        Size f_ButtonSizeLong;

        public Button()
            : base()
        {

            f_ButtonSizeStandard = new Size(77, 26);
            f_ButtonSizeLong = new Size(125, 26);


            // Both fields must be set before ResetButtonState below, which reads them; with these
            // defaults a new button shows the standard secondary image, black text and a hand
            // cursor.
            f_IsPrimaryButton = false;
            f_ButtonLength = ButtonLength.Standard;

            // Keeps the inherited point size and changes only the family and weight.
            Font = new Font("Arial", this.Font.SizeInPoints, FontStyle.Bold);
            BackgroundImageLayout = ImageLayout.Center;

            // Make this button flat without a border
            FlatStyle = FlatStyle.Flat;
            FlatAppearance.BorderSize = 0;



            ResetButtonState();
        }



        public bool IsPrimaryButton
        {
            get { return f_IsPrimaryButton; }
            set
            {
                f_IsPrimaryButton = value;
                // Changing the role immediately swaps image and text colour; through Enabled, so a
                // disabled button keeps its grey look.
                Enabled = Enabled;
            }
        }




        public ButtonLength SelectedButtonLength
        {
            get { return f_ButtonLength; }
            set
            {

                f_ButtonLength = value;

                // Any other enum value gets the standard size, while the value itself is still
                // stored.
                switch (value)
                {
                    case ButtonLength.Standard:
                        Size = f_ButtonSizeStandard;
                        break;
                    case ButtonLength.Long:
                        Size = f_ButtonSizeLong;
                        break;
                    default:
                        Size = f_ButtonSizeStandard;
                        break;
                }

                // Through Enabled, so a disabled button gets the disabled image for the new length.
                Enabled = Enabled;
            }
        }


        public new bool Enabled
        {
            get { return base.Enabled; }
            set
            {
                base.Enabled = value;
                if (base.Enabled)
                {
                    ResetButtonState();
                }
                else
                {

                    // A length matching neither case keeps whatever image was already there.
                    switch (SelectedButtonLength)
                    {
                        case ButtonLength.Standard:
                            BackgroundImage = global::BrimeVia.BaseControls.Properties.Resources.sageDisabledButton;
                            break;

                        case ButtonLength.Long:
                            BackgroundImage = global::BrimeVia.BaseControls.Properties.Resources.sageDisabledButtonLong;
                            break;

                    }
                    ForeColor = Color.Gray;
                    Cursor = Cursors.Default;

                }
            }
        }




        public void ResetButtonState()
        {

            switch (SelectedButtonLength)
            {
                case ButtonLength.Standard:
                    if (IsPrimaryButton)
                    {
                        BackgroundImage = global::BrimeVia.BaseControls.Properties.Resources.sagePrimaryButton;
                        ForeColor = Color.White;
                    }
                    else
                    {
                        BackgroundImage = global::BrimeVia.BaseControls.Properties.Resources.sageSecondaryButton;
                        ForeColor = Color.Black;
                    }
                    break;

                case ButtonLength.Long:
                    if (IsPrimaryButton)
                    {
                        BackgroundImage = global::BrimeVia.BaseControls.Properties.Resources.sagePrimaryButtonLong;
                        ForeColor = Color.White;
                    }
                    else
                    {
                        BackgroundImage = global::BrimeVia.BaseControls.Properties.Resources.sageSecondaryButtonLong;
                        ForeColor = Color.Black;
                    }
                    break;

            }
            // The disabled branch of Enabled sets this back to the default arrow.
            Cursor = Cursors.Hand;
           
        }



        public enum ButtonLength
        {
            Standard = 0,
            Long = 1
        }
    }

}
