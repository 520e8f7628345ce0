namespace Bellatec.SR.IntegratorDLL {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="IntegratorDLL.SRIntegratorService", CallbackContract=typeof(Bellatec.SR.IntegratorDLL.ISRIntegratorServiceCallback))]
    public interface ISRIntegratorService {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SRIntegratorService/Join", ReplyAction="http://tempuri.org/SRIntegratorService/JoinResponse")]
        bool Join(Bellatec.SR.ServiceReportDataStructures.ServiceReport serviceReport);

        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/SRIntegratorService/Join", ReplyAction="http://tempuri.org/SRIntegratorService/JoinResponse")]
        System.IAsyncResult BeginJoin(Bellatec.SR.ServiceReportDataStructures.ServiceReport serviceReport, System.AsyncCallback callback, object asyncState);
        
        bool EndJoin(System.IAsyncResult result);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SRIntegratorService/Update", ReplyAction="http://tempuri.org/SRIntegratorService/UpdateResponse")]
        bool Update(Bellatec.SR.ServiceReportDataStructures.ServiceReport serviceReport);

        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/SRIntegratorService/Update", ReplyAction="http://tempuri.org/SRIntegratorService/UpdateResponse")]
        System.IAsyncResult BeginUpdate(Bellatec.SR.ServiceReportDataStructures.ServiceReport serviceReport, System.AsyncCallback callback, object asyncState);
        
        bool EndUpdate(System.IAsyncResult result);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SRIntegratorService/Leave", ReplyAction="*")]
        void Leave();

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SRIntegratorService/ServiceReportResponse", ReplyAction="*")]
        void ServiceReportResponse();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SRIntegratorService/AttachmentReceived", ReplyAction="*")]
        void AttachmentReceived();
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    public interface ISRIntegratorServiceCallback {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://integrator.example/SRIntegratorService/ExtractServiceReport", ReplyAction="http://tempuri.org/SRIntegratorService/ExtractServiceReportResponse")]
        Bellatec.SR.ServiceReportDataStructures.ServiceReport ExtractServiceReport(string joinID);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://integrator.example/SRIntegratorService/ExtractServiceReport", ReplyAction="http://tempuri.org/SRIntegratorService/ExtractServiceReportResponse")]
        System.IAsyncResult BeginExtractServiceReport(string joinID, System.AsyncCallback callback, object asyncState);
        
        Bellatec.SR.ServiceReportDataStructures.ServiceReport EndExtractServiceReport(System.IAsyncResult result);

        [System.ServiceModel.OperationContractAttribute(Action="http://integrator.example/SRIntegratorService/RequestAttachment", ReplyAction="http://tempuri.org/SRIntegratorService/RequestAttachmentResponse")]
        Bellatec.SR.ServiceReportDataStructures.Attachment RequestAttachment(string joinID, string attachmentID);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://integrator.example/SRIntegratorService/RequestAttachment", ReplyAction="http://tempuri.org/SRIntegratorService/RequestAttachmentResponse")]
        System.IAsyncResult BeginRequestAttachment(string joinID, string attachmentID, System.AsyncCallback callback, object asyncState);
        
        Bellatec.SR.ServiceReportDataStructures.Attachment EndRequestAttachment(System.IAsyncResult result);
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    public interface ISRIntegratorServiceChannel : Bellatec.SR.IntegratorDLL.ISRIntegratorService, System.ServiceModel.IClientChannel {
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class SRIntegratorServiceClient : System.ServiceModel.DuplexClientBase<Bellatec.SR.IntegratorDLL.ISRIntegratorService>, Bellatec.SR.IntegratorDLL.ISRIntegratorService {
        
        public SRIntegratorServiceClient(System.ServiceModel.InstanceContext callbackInstance) : 
                base(callbackInstance) {
        }
        
        public SRIntegratorServiceClient(System.ServiceModel.InstanceContext callbackInstance, string endpointConfigurationName) : 
                base(callbackInstance, endpointConfigurationName) {
        }
        
        public SRIntegratorServiceClient(System.ServiceModel.InstanceContext callbackInstance, string endpointConfigurationName, string remoteAddress) : 
                base(callbackInstance, endpointConfigurationName, remoteAddress) {
        }
        
        public SRIntegratorServiceClient(System.ServiceModel.InstanceContext callbackInstance, string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(callbackInstance, endpointConfigurationName, remoteAddress) {
        }
        
        public SRIntegratorServiceClient(System.ServiceModel.InstanceContext callbackInstance, System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(callbackInstance, binding, remoteAddress) {
        }
        
        public bool Join(Bellatec.SR.ServiceReportDataStructures.ServiceReport serviceReport) {
            return base.Channel.Join(serviceReport);
        }
        
        public System.IAsyncResult BeginJoin(Bellatec.SR.ServiceReportDataStructures.ServiceReport serviceReport, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginJoin(serviceReport, callback, asyncState);
        }
        
        public bool EndJoin(System.IAsyncResult result) {
            return base.Channel.EndJoin(result);
        }
        
        public bool Update(Bellatec.SR.ServiceReportDataStructures.ServiceReport serviceReport) {
            return base.Channel.Update(serviceReport);
        }
        
        public System.IAsyncResult BeginUpdate(Bellatec.SR.ServiceReportDataStructures.ServiceReport serviceReport, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginUpdate(serviceReport, callback, asyncState);
        }
        
        public bool EndUpdate(System.IAsyncResult result) {
            return base.Channel.EndUpdate(result);
        }
        
        public void Leave() {
            base.Channel.Leave();
        }
        
        public void ServiceReportResponse() {
            base.Channel.ServiceReportResponse();
        }
        
        public void AttachmentReceived() {
            base.Channel.AttachmentReceived();
        }
    }
}


namespace Bellatec.SR.IntegratorDLL {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="IntegratorDLL.SRIntegratorApp", CallbackContract=typeof(Bellatec.SR.IntegratorDLL.ISRIntegratorAppCallback))]
    public interface ISRIntegratorApp {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SRIntegratorApp/IntegratorAppEnter", ReplyAction="*")]
        void IntegratorAppEnter(string IntegratorAppID);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SRIntegratorApp/IntegratorAppExit", ReplyAction="*")]
        void IntegratorAppExit(string IntegratorAppID);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SRIntegratorApp/GetServiceReports", ReplyAction="http://tempuri.org/SRIntegratorApp/GetServiceReportsResponse")]
        Bellatec.SR.ServiceReportDataStructures.ServiceReport[] GetServiceReports();
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/SRIntegratorApp/GetServiceReports", ReplyAction="http://tempuri.org/SRIntegratorApp/GetServiceReportsResponse")]
        System.IAsyncResult BeginGetServiceReports(System.AsyncCallback callback, object asyncState);
        
        Bellatec.SR.ServiceReportDataStructures.ServiceReport[] EndGetServiceReports(System.IAsyncResult result);

        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SRIntegratorApp/SendAttachment", ReplyAction="*")]
        void SendAttachment(string to, string location);
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    public interface ISRIntegratorAppChannel : Bellatec.SR.IntegratorDLL.ISRIntegratorApp, System.ServiceModel.IClientChannel {
    }
    
    [System.ServiceModel.CallbackBehaviorAttribute(ConcurrencyMode=System.ServiceModel.ConcurrencyMode.Multiple, UseSynchronizationContext=false)]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "3.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class SRIntegratorAppClient : System.ServiceModel.DuplexClientBase<Bellatec.SR.IntegratorDLL.ISRIntegratorApp>, Bellatec.SR.IntegratorDLL.ISRIntegratorApp {
        
        public SRIntegratorAppClient(System.ServiceModel.InstanceContext callbackInstance) : 
                base(callbackInstance) {
        }
        
        public SRIntegratorAppClient(System.ServiceModel.InstanceContext callbackInstance, string endpointConfigurationName) : 
                base(callbackInstance, endpointConfigurationName) {
        }
        
        public SRIntegratorAppClient(System.ServiceModel.InstanceContext callbackInstance, string endpointConfigurationName, string remoteAddress) : 
                base(callbackInstance, endpointConfigurationName, remoteAddress) {
        }
        
        public SRIntegratorAppClient(System.ServiceModel.InstanceContext callbackInstance, string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(callbackInstance, endpointConfigurationName, remoteAddress) {
        }
        
        public SRIntegratorAppClient(System.ServiceModel.InstanceContext callbackInstance, System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(callbackInstance, binding, remoteAddress) {
        }
        
        public void IntegratorAppEnter(string IntegratorAppID) {
            base.Channel.IntegratorAppEnter(IntegratorAppID);
        }
        
        public void IntegratorAppExit(string IntegratorAppID) {
            base.Channel.IntegratorAppExit(IntegratorAppID);
        }
        
        public Bellatec.SR.ServiceReportDataStructures.ServiceReport[] GetServiceReports() {
            return base.Channel.GetServiceReports();
        }
        
        public System.IAsyncResult BeginGetServiceReports(System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetServiceReports(callback, asyncState);
        }
        
        public Bellatec.SR.ServiceReportDataStructures.ServiceReport[] EndGetServiceReports(System.IAsyncResult result) {
            return base.Channel.EndGetServiceReports(result);
        }
        
        public void SendAttachment(string to, string location) {
            base.Channel.SendAttachment(to, location);
        }
    }
}
