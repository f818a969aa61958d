/*
 * Proxy for a SOAP service: each operation forwards its arguments unchanged to the channel that
 * ClientBase opens for the Service1Soap contract and returns the reply as received. Every
 * operation takes a pwd string sent along with the request. Constructors only choose how the
 * endpoint is found: by configuration name, with an optional address override, or from an explicit
 * binding and address.
 */
namespace GalmeTor.Core.it.galmetor.www {
    using System.Data;
    
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    public partial class Service1SoapClient : System.ServiceModel.ClientBase<GalmeTor.Core.it.galmetor.www.Service1Soap>, GalmeTor.Core.it.galmetor.www.Service1Soap {
        /// <summary>
        /// Uses the endpoint for Service1Soap from the application configuration, which must
        /// contain one.
        /// </summary>
        public Service1SoapClient() {
        }
        
        public Service1SoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public Service1SoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public Service1SoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        /// <summary>
        /// Needs no configuration file; the binding and address alone define the endpoint.
        /// </summary>
        public Service1SoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public string Test_PWD(string inputData, string pwd) {
            // Calls go over the channel synchronously; a fault or transport error surfaces as an
            // exception from the channel call, not as a return value.
            return base.Channel.Test_PWD(inputData, pwd);
        }
        
        public string Test1_PWD(string inputData, string pwd) {
            return base.Channel.Test1_PWD(inputData, pwd);
        }
        
        public string GB_Execute_Query(string query, string pwd) {
            return base.Channel.GB_Execute_Query(query, pwd);
        }
        
        public System.Data.DataSet GB_Execute_Query_DS(string query, string pwd, ref string retError) {
            // retError is passed by ref, so whatever text the service sends back for it replaces
            // the caller's value.
            return base.Channel.GB_Execute_Query_DS(query, pwd, ref retError);
        }
        
        public string GB_Execute_View(string viewName, string whereCondition, string pwd) {
            return base.Channel.GB_Execute_View(viewName, whereCondition, pwd);
        }
        
        public object GB_Execute_Scalar(string query, string pwd) {
            // Returns object, so callers must cast the scalar to the type they expect.
            return base.Channel.GB_Execute_Scalar(query, pwd);
        }
        
        public int GB_Execute_NoQuery(string query, string pwd) {
            // Returns the int reply unchanged; this proxy does not interpret it.
            return base.Channel.GB_Execute_NoQuery(query, pwd);
        }
        
        public string GB_Get_FileInfo_InfoGeneraliPercorso(string percorso, string pwd) {
            return base.Channel.GB_Get_FileInfo_InfoGeneraliPercorso(percorso, pwd);
        }
        
        public string GB_Get_FileInfo_LastWriteTime(string nomeFile, string pwd) {
            return base.Channel.GB_Get_FileInfo_LastWriteTime(nomeFile, pwd);
        }
        
        public string GB_Get_FileInfo_LastAccessTime(string nomeFile, string pwd) {
            return base.Channel.GB_Get_FileInfo_LastAccessTime(nomeFile, pwd);
        }
        
        public string GB_Get_FileInfo_FileSize(string nomeFile, string pwd) {
            return base.Channel.GB_Get_FileInfo_FileSize(nomeFile, pwd);
        }
        
        public string GB_Get_FileInfo_DataUltimaModificaPercorso(string percorso, string pwd) {
            return base.Channel.GB_Get_FileInfo_DataUltimaModificaPercorso(percorso, pwd);
        }
        
        public string GB_Get_FileInfo_ElencoFilePercorso(string percorso, string pwd) {
            return base.Channel.GB_Get_FileInfo_ElencoFilePercorso(percorso, pwd);
        }
        
        public string GB_Get_FileInfo_ElencoCartellePercorso(string percorso, string pwd) {
            return base.Channel.GB_Get_FileInfo_ElencoCartellePercorso(percorso, pwd);
        }
        
        public string GB_Get_FileInfo_ElencoSottoCartellePercorso(string percorso, string pwd) {
            return base.Channel.GB_Get_FileInfo_ElencoSottoCartellePercorso(percorso, pwd);
        }
        
        public bool GB_Get_FileInfo_IsReadOnly(string nomeFile, string pwd) {
            // Unlike the other file info calls, which return strings, this one returns a bool.
            return base.Channel.GB_Get_FileInfo_IsReadOnly(nomeFile, pwd);
        }
    }
}
