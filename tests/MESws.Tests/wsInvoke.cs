// The client of the MES web service as generated from its WSDL (`wsdl -n:MESws.Tests http://127.0.0.1:<port>/MESws/wsInvoke.asmx?WSDL`,
// Mono's Web Services Description Language Utility), the same way as 015's wsInvoke/Reference.vb; the async members are left out.
namespace MESws.Tests {
    using System.Xml.Serialization;
    using System.Diagnostics;
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.ComponentModel;
    using System;
    using System.Data;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "0.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="wsInvokeSoap", Namespace="http://www.vendor.example/wsInvoke")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(object[]))]
    public partial class wsInvoke : System.Web.Services.Protocols.SoapHttpClientProtocol {
        /// <remarks/>
        public wsInvoke() {
            this.Url = "http://127.0.0.1/MESws/wsInvoke.asmx";
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/invokeSrv", RequestNamespace="http://www.vendor.example/wsInvoke", ResponseNamespace="http://www.vendor.example/wsInvoke", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public object invokeSrv(string method, object[] parameters) {
            object[] results = this.Invoke("invokeSrv", new object[] {
                        method,
                        parameters});
            return ((object)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/invokeSrv_DataTableParameter", RequestNamespace="http://www.vendor.example/wsInvoke", ResponseNamespace="http://www.vendor.example/wsInvoke", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public object invokeSrv_DataTableParameter(string method, object[] parameters, ref System.Data.DataTable pDataTable) {
            object[] results = this.Invoke("invokeSrv_DataTableParameter", new object[] {
                        method,
                        parameters,
                        pDataTable});
            pDataTable = ((System.Data.DataTable)(results[1]));
            return ((object)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/invokeSrv_DataTable", RequestNamespace="http://www.vendor.example/wsInvoke", ResponseNamespace="http://www.vendor.example/wsInvoke", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public object invokeSrv_DataTable(string method, string InXml, ref System.Data.DataTable pDataTable) {
            object[] results = this.Invoke("invokeSrv_DataTable", new object[] {
                        method,
                        InXml,
                        pDataTable});
            pDataTable = ((System.Data.DataTable)(results[1]));
            return ((object)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/invokeSrv_DataSet", RequestNamespace="http://www.vendor.example/wsInvoke", ResponseNamespace="http://www.vendor.example/wsInvoke", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public object invokeSrv_DataSet(string method, string InXml, ref System.Data.DataSet pDataSet) {
            object[] results = this.Invoke("invokeSrv_DataSet", new object[] {
                        method,
                        InXml,
                        pDataSet});
            pDataSet = ((System.Data.DataSet)(results[1]));
            return ((object)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/invokeSrv_Session", RequestNamespace="http://www.vendor.example/wsInvoke", ResponseNamespace="http://www.vendor.example/wsInvoke", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public object invokeSrv_Session(string method, object[] parameters) {
            object[] results = this.Invoke("invokeSrv_Session", new object[] {
                        method,
                        parameters});
            return ((object)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.vendor.example/wsInvoke/Test", RequestNamespace="http://www.vendor.example/wsInvoke", ResponseNamespace="http://www.vendor.example/wsInvoke", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string Test(string UserNo) {
            object[] results = this.Invoke("Test", new object[] {
                        UserNo});
            return ((string)(results[0]));
        }

    }
}
