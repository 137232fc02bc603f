namespace BrimeVia.Libraries.wsVan {
    using System.Web.Services;
    using System.Web.Services.Protocols;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.3053")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="wsVanSoap", Namespace="http://tempuri.org/web_services/wsVan/wsVan")]
    public class wsVan : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        public wsVan() {
            this.Url = global::BrimeVia.Libraries.Properties.Settings.Default.BrimeVia_Libraries_wsVan_wsVan;
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/web_services/wsVan/wsVan/ProcessRequest", RequestNamespace="http://tempuri.org/web_services/wsVan/wsVan", ResponseNamespace="http://tempuri.org/web_services/wsVan/wsVan", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ProcessRequest(string xml) {
            object[] results = this.Invoke("ProcessRequest", new object[] {
                        xml});
            return ((string)(results[0]));
        }
    }
}
