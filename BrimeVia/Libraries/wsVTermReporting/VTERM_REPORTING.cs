namespace BrimeVia.Libraries.wsVTermReporting {
    using System.Web.Services;
    using System.Web.Services.Protocols;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="VTERM_REPORTINGSoap", Namespace="http://tempuri.org/web_services/wsVTermReporting/VTERM_REPORTING")]
    public class VTERM_REPORTING : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        public VTERM_REPORTING() {
            this.Url = global::BrimeVia.Libraries.Properties.Settings.Default.BrimeVia_Libraries_wsVTermReporting_VTERM_REPORTING;
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/web_services/wsVTermReporting/VTERM_REPORTING/VIEW_BANKCARD_TRANSACTION_DETAIL", RequestNamespace="http://tempuri.org/web_services/wsVTermReporting/VTERM_REPORTING", ResponseNamespace="http://tempuri.org/web_services/wsVTermReporting/VTERM_REPORTING", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Data.DataSet VIEW_BANKCARD_TRANSACTION_DETAIL(string M_ID, string M_KEY, string REFERENCE) {
            object[] results = this.Invoke("VIEW_BANKCARD_TRANSACTION_DETAIL", new object[] {
                        M_ID,
                        M_KEY,
                        REFERENCE});
            return ((System.Data.DataSet)(results[0]));
        }
    }
}
