using System;
using System.CodeDom.Compiler;
using System.ServiceModel;
using Bellatec.SR.ServiceReportDataStructures;

namespace Bellatec.SR.IntegratorDLL
{

[ServiceContract(ConfigurationName = "ISRIntegratorApp", CallbackContract = typeof(ISRIntegratorAppCallback), SessionMode = SessionMode.Required)]
[GeneratedCode("System.ServiceModel", "3.0.0.0")]
public interface ISRIntegratorApp
{
    [OperationContract(IsOneWay = true, IsTerminating = false, IsInitiating = true, Action = "http://tempuri.org/ISRIntegratorApp/IntegratorAppEnter")]
    void IntegratorAppEnter(string IntegratorAppID);

    [OperationContract(IsOneWay = true, IsTerminating = true, IsInitiating = true, Action = "http://tempuri.org/ISRIntegratorApp/IntegratorAppExit")]
    void IntegratorAppExit(string IntegratorAppID);

    [OperationContract(Action = "http://tempuri.org/ISRIntegratorApp/GetServiceReports", ReplyAction = "http://tempuri.org/ISRIntegratorApp/GetServiceReportsResponse")]
    ServiceReport[] GetServiceReports();

    [OperationContract(AsyncPattern = true, Action = "http://tempuri.org/ISRIntegratorApp/GetServiceReports", ReplyAction = "http://tempuri.org/ISRIntegratorApp/GetServiceReportsResponse")]
    IAsyncResult BeginGetServiceReports(AsyncCallback callback, object asyncState);

    ServiceReport[] EndGetServiceReports(IAsyncResult result);

    [OperationContract(IsOneWay = true, Action = "http://tempuri.org/ISRIntegratorApp/SendAttachment")]
    void SendAttachment(string to, string location);
}

[GeneratedCode("System.ServiceModel", "3.0.0.0")]
public interface ISRIntegratorAppCallback
{
    [OperationContract(IsOneWay = true, Action = "http://tempuri.org/ISRIntegratorApp/ServiceReportJoined")]
    void ServiceReportJoined(ServiceReport serviceReport);

    [OperationContract(IsOneWay = true, Action = "http://tempuri.org/ISRIntegratorApp/ServiceReportLeft")]
    void ServiceReportLeft(ServiceReport serviceReport);

    [OperationContract(IsOneWay = true, Action = "http://tempuri.org/ISRIntegratorApp/ServiceReportUpdated")]
    void ServiceReportUpdated(ServiceReport serviceReport);

    [OperationContract(IsOneWay = true, Action = "http://tempuri.org/ISRIntegratorApp/SendAttachmentAck")]
    void SendAttachmentAck(bool returnMessage);
}

[ServiceContract(ConfigurationName = "ISRIntegratorService", CallbackContract = typeof(ISRIntegratorServiceCallback), SessionMode = SessionMode.Required)]
[GeneratedCode("System.ServiceModel", "3.0.0.0")]
public interface ISRIntegratorService
{
    [OperationContract(Action = "http://tempuri.org/ISRIntegratorService/Join", ReplyAction = "http://tempuri.org/ISRIntegratorService/JoinResponse")]
    bool Join(ServiceReport serviceReport);

    [OperationContract(AsyncPattern = true, Action = "http://tempuri.org/ISRIntegratorService/Join", ReplyAction = "http://tempuri.org/ISRIntegratorService/JoinResponse")]
    IAsyncResult BeginJoin(ServiceReport serviceReport, AsyncCallback callback, object asyncState);

    bool EndJoin(IAsyncResult result);

    [OperationContract(Action = "http://tempuri.org/ISRIntegratorService/Update", ReplyAction = "http://tempuri.org/ISRIntegratorService/UpdateResponse")]
    bool Update(ServiceReport serviceReport);

    [OperationContract(AsyncPattern = true, Action = "http://tempuri.org/ISRIntegratorService/Update", ReplyAction = "http://tempuri.org/ISRIntegratorService/UpdateResponse")]
    IAsyncResult BeginUpdate(ServiceReport serviceReport, AsyncCallback callback, object asyncState);

    bool EndUpdate(IAsyncResult result);

    [OperationContract(IsOneWay = true, IsTerminating = true, IsInitiating = false, Action = "http://tempuri.org/ISRIntegratorService/Leave")]
    void Leave();

    [OperationContract(IsOneWay = true, IsTerminating = false, IsInitiating = true, Action = "http://tempuri.org/ISRIntegratorService/ServiceReportResponse")]
    void ServiceReportResponse();

    [OperationContract(IsOneWay = true, IsTerminating = false, IsInitiating = true, Action = "http://tempuri.org/ISRIntegratorService/AttachmentReceived")]
    void AttachmentReceived();
}

[GeneratedCode("System.ServiceModel", "3.0.0.0")]
public interface ISRIntegratorServiceCallback
{
    [OperationContract(IsOneWay = true, Action = "http://tempuri.org/ISRIntegratorService/ReceiveAttachment")]
    void ReceiveAttachment(string location);

    [OperationContract(IsOneWay = true, Action = "http://tempuri.org/ISRIntegratorService/PingServiceReport")]
    void PingServiceReport();
}
}
