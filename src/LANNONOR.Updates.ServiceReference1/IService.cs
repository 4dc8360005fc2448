namespace LANNONOR.Updates.ServiceReference1 {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="ServiceReference1.IService")]
    public interface IService {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService/Authenticate", ReplyAction="http://tempuri.org/IService/AuthenticateResponse")]
        void Authenticate(string Password);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService/GetLatestEligibleUpdate", ReplyAction="http://tempuri.org/IService/GetLatestEligibleUpdateResponse")]
        LANNONOR.Updates.ServiceReference1.Update GetLatestEligibleUpdate(LANNONOR.Updates.ServiceReference1.LicenseSerializable Lic);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService/GetProduct", ReplyAction="http://tempuri.org/IService/GetProductResponse")]
        LANNONOR.Updates.ServiceReference1.Product GetProduct(int Key);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService/GetUpdate", ReplyAction="http://tempuri.org/IService/GetUpdateResponse")]
        LANNONOR.Updates.ServiceReference1.Update GetUpdate(int Key);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService/GetAllEligibleUpdates", ReplyAction="http://tempuri.org/IService/GetAllEligibleUpdatesResponse")]
        LANNONOR.Updates.ServiceReference1.Update[] GetAllEligibleUpdates(LANNONOR.Updates.ServiceReference1.LicenseSerializable Lic);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService/GetAllIneligibleUpdates", ReplyAction="http://tempuri.org/IService/GetAllIneligibleUpdatesResponse")]
        LANNONOR.Updates.ServiceReference1.Update[] GetAllIneligibleUpdates(LANNONOR.Updates.ServiceReference1.LicenseSerializable Lic);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService/AddDownload", ReplyAction="http://tempuri.org/IService/AddDownloadResponse")]
        int AddDownload(LANNONOR.Updates.ServiceReference1.LicenseSerializable l, LANNONOR.Updates.ServiceReference1.Update u);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService/UpdateDownloadComplete", ReplyAction="http://tempuri.org/IService/UpdateDownloadCompleteResponse")]
        void UpdateDownloadComplete(int DownloadKey);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/IService/AddQuery", ReplyAction="http://tempuri.org/IService/AddQueryResponse")]
        int AddQuery(LANNONOR.Updates.ServiceReference1.LicenseSerializable Lic);
    }
}
