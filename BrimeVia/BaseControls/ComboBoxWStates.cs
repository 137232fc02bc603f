/*
 * Combo box that loads the embedded country XML once per instance, then on request shows only the
 * states of one country code, with state codes as values.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using System.IO;
using System.Data;

namespace BrimeVia.BaseControls
{
    public class ComboBoxWStates : ComboBox
    {


        DataSet DSCC = new DataSet();

        public ComboBoxWStates()
            : base()
        {

            if (!this.DesignMode)
            {


                System.Reflection.Assembly ModuleAssembly = System.Reflection.Assembly.GetExecutingAssembly();
                using (Stream objStream = ModuleAssembly.GetManifestResourceStream("BrimeVia.BaseControls.Resources.ISOCountryCodes.xml"))
                {
                    XmlDocument xmlDoc = new XmlDocument();
                    xmlDoc.Load(objStream);


                    // Rewinds the stream that XmlDocument.Load has consumed, so the DataSet can
                    // read it.
                    objStream.Seek(0, SeekOrigin.Begin);


                    DSCC.ReadXml(objStream);
                }




            }

        }

        public bool LoadStatesForGivenCountryCode(string CountryCode)
        {
            bool blnStatus = true;

            try
            {

                // Quotes are doubled to keep the code one filter literal: X'Y becomes
                // CountryCode='X''Y'.
                string filterExpression = "CountryCode='" + CountryCode.Replace("'", "''") + "'";

                DataView dv = new DataView(DSCC.Tables["State"], filterExpression, "", DataViewRowState.CurrentRows);

                DataSource = dv;

                base.DisplayMember = "StateName";
                base.ValueMember = "StateCode";
                // With no matching states the list is empty and selecting index 0 throws, so the
                // method returns false while the empty view stays bound.
                SelectedIndex = 0;
            }
            catch
            {
                blnStatus = false;
            }

            return blnStatus;


        }





    }

}
