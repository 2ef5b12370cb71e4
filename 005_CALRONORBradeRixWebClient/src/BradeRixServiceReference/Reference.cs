/*
 * Declares the SOAP contract for an order service and a WCF client proxy that implements it. Every
 * operation takes a user id and password, and the contract attributes bind each method to a SOAP
 * action and use XmlSerializer formatting. The client derives from ClientBase, so its constructors
 * only choose the endpoint, either from configuration by name or from an explicit binding and
 * address. Each client method passes its arguments straight to the channel that ClientBase builds
 * and returns the reply as a string, a DataSet or a DataTable.
 */
namespace CALRONOR.BradeRix.WebClient.BradeRixServiceReference {
    using System.Data;
    
    
    /// <summary>
    /// ConfigurationName is the contract name that endpoint entries in the application
    /// configuration must use, since the configuration-based client constructors look endpoints up
    /// by it.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [global::System.ServiceModel.ServiceContractAttribute(Namespace="http://www.lab-orders.example/", ConfigurationName="BradeRixServiceReference.BradeRixServiceSoap")]
    public interface BradeRixServiceSoap {
        
        /// <summary>
        /// ReplyAction "*" accepts a reply with any action, and SupportFaults lets SOAP faults
        /// reach the caller as FaultException instead of being treated as ordinary replies.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://www.lab-orders.example/UploadOrder", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        System.String UploadOrder(string userId, string password, System.Data.DataSet orderDataSet);

        [global::System.ServiceModel.OperationContractAttribute(Action="http://www.lab-orders.example/GetMsgBalance", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        System.String GetMsgBalance(string userId, string password);
        
        /// <summary>
        /// The order is selected by billCode and comes back as a DataSet rebuilt from the response
        /// XML.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://www.lab-orders.example/GetOrder", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        System.Data.DataSet GetOrder(string userId, string password, string billCode);
        
        [global::System.ServiceModel.OperationContractAttribute(Action="http://www.lab-orders.example/Authentication", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        System.String Authentication(string userId, string password);
        
        /// <summary>
        /// Unlike GetOrder, this returns a single DataTable rather than a DataSet.
        /// </summary>
        [global::System.ServiceModel.OperationContractAttribute(Action="http://www.lab-orders.example/GetToothMaterialInfo", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        System.Data.DataTable GetToothMaterialInfo(string userId, string password);

        [global::System.ServiceModel.OperationContractAttribute(Action="http://www.lab-orders.example/GetCustShiBieMa", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        System.String GetCustShiBieMa(string userId, string password);
        
        [global::System.ServiceModel.OperationContractAttribute(Action="http://www.lab-orders.example/GetCustCaption", ReplyAction="*")]
        [global::System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        System.String GetCustCaption(string userId, string password);
    }
    
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class BradeRixServiceSoapClient : System.ServiceModel.ClientBase<CALRONOR.BradeRix.WebClient.BradeRixServiceReference.BradeRixServiceSoap>, CALRONOR.BradeRix.WebClient.BradeRixServiceReference.BradeRixServiceSoap {
        
        /// <summary>
        /// Uses the only client endpoint configured for this contract; if there is none, or more
        /// than one, ClientBase throws InvalidOperationException.
        /// </summary>
        public BradeRixServiceSoapClient() {
        }
        
        public BradeRixServiceSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        /// <summary>
        /// The address string replaces the address of the named configuration entry while its
        /// binding and behaviors stay in use.
        /// </summary>
        public BradeRixServiceSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public BradeRixServiceSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        /// <summary>
        /// Needs no configuration at all, because the binding and address are both supplied here.
        /// </summary>
        public BradeRixServiceSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }

        public string UploadOrder(string userId, string password, System.Data.DataSet orderDataSet) {
            // Reading base.Channel opens the channel on first use, and the call blocks until a
            // reply, a fault or the binding's send timeout.
            return base.Channel.UploadOrder(userId, password, orderDataSet);
        }

        public string GetMsgBalance(string userId, string password) {
            return base.Channel.GetMsgBalance(userId, password);
        }

        public System.Data.DataSet GetOrder(string userId, string password, string billCode) {
            return base.Channel.GetOrder(userId, password, billCode);
        }

        public System.String Authentication(string userId, string password) {
            return base.Channel.Authentication(userId, password);
        }
        
        public System.Data.DataTable GetToothMaterialInfo(string userId, string password) {
            return base.Channel.GetToothMaterialInfo(userId, password);
        }

        public System.String GetCustShiBieMa(string userId, string password)
        {
            return base.Channel.GetCustShiBieMa(userId, password);
        }

        public System.String GetCustCaption(string userId, string password) {
            return base.Channel.GetCustCaption(userId, password);
        }
    }
}
