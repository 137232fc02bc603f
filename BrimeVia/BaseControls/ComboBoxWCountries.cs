/*
 * Combo box that fills itself on request with countries read from an XML file embedded in the
 * assembly, showing names and using codes as values.
 */
using System.Windows.Forms;
using System.Xml;
using System.IO;
using System.Data;

namespace BrimeVia.BaseControls
{
    public class ComboBoxWCountries : ComboBox
    {
        public ComboBoxWCountries()
            : base()
        {

            if (!this.DesignMode)
            {

            }

        }

        public bool LoadCountries(string DefaultCountryCode)
        {
            bool blnStatus = true;

            try
            {

                System.Reflection.Assembly ModuleAssembly = System.Reflection.Assembly.GetExecutingAssembly();
                using (Stream objStream = ModuleAssembly.GetManifestResourceStream("BrimeVia.BaseControls.Resources.ISOCountryCodes.xml"))
                {
                    XmlDocument xmlDoc = new XmlDocument();
                    xmlDoc.Load(objStream);


                    // XmlDocument.Load read the stream to its end; rewinding lets the DataSet read
                    // the same bytes again.
                    objStream.Seek(0, SeekOrigin.Begin);

                    System.Data.DataSet ds = new System.Data.DataSet();
                    ds.ReadXml(objStream);

                    // ReadXml infers tables from the element structure; the Country table must
                    // supply CountryName and CountryCode columns for the member names below.
                    DataSource = ds.Tables["Country"];
                    base.DisplayMember = "CountryName";
                    base.ValueMember = "CountryCode";

                    SelectedValue = DefaultCountryCode;
                }


            }
            catch
            {
                // Any exception while loading or binding is reported only through the false
                // return.
                blnStatus = false;
               
            }
            return blnStatus;

        }

    }

}
