namespace Bellatec.SR.IntegratorDLL {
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
