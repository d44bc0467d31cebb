// The SOAP client of the engine file server's web service (IAApplicationLibraryServices.asmx), in
// the form the web-reference generator gives: one synchronous method per IIAEngineServer call.
namespace IAWebServices {
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.ComponentModel;

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="IAAppLibSoapServicesSoap", Namespace="http://bridaTix.com/IAApplicationLibraryServices/")]
    public class IAAppLibSoapServices : System.Web.Services.Protocols.SoapHttpClientProtocol {

        /// <remarks/>
        public IAAppLibSoapServices() {
            this.Url = "http://localhost/IAApplicationLibraryServices/IAApplicationLibraryServices.asmx";
        }


        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/AcceptAuthenticateRequest", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public byte[] AcceptAuthenticateRequest(byte[] authenticateRequest, string u, string pw, out int yref) {
            object[] results = this.Invoke("AcceptAuthenticateRequest", new object[] {authenticateRequest, u, pw});
            yref = ((int)(results[1]));
            return ((byte[])(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/AcceptClientResponse", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public byte[] AcceptClientResponse(byte[] clientResponse, int yref) {
            object[] results = this.Invoke("AcceptClientResponse", new object[] {clientResponse, yref});
            return ((byte[])(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/WhoAreYou", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string WhoAreYou() {
            object[] results = this.Invoke("WhoAreYou", new object[] {});
            return ((string)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/WhereAreYou", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string WhereAreYou() {
            object[] results = this.Invoke("WhereAreYou", new object[] {});
            return ((string)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/WhatPort", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int WhatPort() {
            object[] results = this.Invoke("WhatPort", new object[] {});
            return ((int)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/GetUpdateCount", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int GetUpdateCount() {
            object[] results = this.Invoke("GetUpdateCount", new object[] {});
            return ((int)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/Root", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string Root(string s) {
            object[] results = this.Invoke("Root", new object[] {s});
            return ((string)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/BaseRoot", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string BaseRoot() {
            object[] results = this.Invoke("BaseRoot", new object[] {});
            return ((string)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/Directory", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int Directory(int yref, string at, string aPattern, out string[] a, out string[] b) {
            object[] results = this.Invoke("Directory", new object[] {yref, at, aPattern});
            a = ((string[])(results[1]));
            b = ((string[])(results[2]));
            return ((int)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/FindFiles", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int FindFiles(int yref, string aPattern, out string[] aListOf) {
            object[] results = this.Invoke("FindFiles", new object[] {yref, aPattern});
            aListOf = ((string[])(results[1]));
            return ((int)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/ClaimAndHold", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int ClaimAndHold(int yref, string aFilePath, string aSessionId) {
            object[] results = this.Invoke("ClaimAndHold", new object[] {yref, aFilePath, aSessionId});
            return ((int)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/Resolve", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string Resolve(int aRef) {
            object[] results = this.Invoke("Resolve", new object[] {aRef});
            return ((string)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/Release", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void Release(int aRef) {
            this.Invoke("Release", new object[] {aRef});
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/SessionEnd", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void SessionEnd(string aSessionId) {
            this.Invoke("SessionEnd", new object[] {aSessionId});
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/BeginUpload", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int BeginUpload(int yref, string aFilePath) {
            object[] results = this.Invoke("BeginUpload", new object[] {yref, aFilePath});
            return ((int)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/UploadRead", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int UploadRead(int aRef, int length, out byte[] b) {
            object[] results = this.Invoke("UploadRead", new object[] {aRef, length});
            b = ((byte[])(results[1]));
            return ((int)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/EndUpload", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool EndUpload(int aRef, long totalLength) {
            object[] results = this.Invoke("EndUpload", new object[] {aRef, totalLength});
            return ((bool)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/BeginDownload", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int BeginDownload(int yref, string aFilePath) {
            object[] results = this.Invoke("BeginDownload", new object[] {yref, aFilePath});
            return ((int)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/DownloadWrite", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool DownloadWrite(int aRef, byte[] b, int length) {
            object[] results = this.Invoke("DownloadWrite", new object[] {aRef, b, length});
            return ((bool)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/EndDownload", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool EndDownload(int aRef, long totalLength) {
            object[] results = this.Invoke("EndDownload", new object[] {aRef, totalLength});
            return ((bool)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/Delete", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool Delete(int yref, string onCentral) {
            object[] results = this.Invoke("Delete", new object[] {yref, onCentral});
            return ((bool)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/DeleteDirectory", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool DeleteDirectory(int yref, string onCentral) {
            object[] results = this.Invoke("DeleteDirectory", new object[] {yref, onCentral});
            return ((bool)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/CreateDirectory", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool CreateDirectory(int yref, string onCentral) {
            object[] results = this.Invoke("CreateDirectory", new object[] {yref, onCentral});
            return ((bool)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/Rename", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool Rename(int yref, string onCentral, string toCentral) {
            object[] results = this.Invoke("Rename", new object[] {yref, onCentral, toCentral});
            return ((bool)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/CopyFile", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool CopyFile(int yref, string onCentral, string toCentral) {
            object[] results = this.Invoke("CopyFile", new object[] {yref, onCentral, toCentral});
            return ((bool)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/CopyDirectory", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool CopyDirectory(int yref, string onCentral, string toCentral) {
            object[] results = this.Invoke("CopyDirectory", new object[] {yref, onCentral, toCentral});
            return ((bool)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/GetFileAttributes", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string[] GetFileAttributes(int yref, string onCentral) {
            object[] results = this.Invoke("GetFileAttributes", new object[] {yref, onCentral});
            return ((string[])(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/DirectoryExists", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool DirectoryExists(int yref, string onCentral) {
            object[] results = this.Invoke("DirectoryExists", new object[] {yref, onCentral});
            return ((bool)(results[0]));
        }

        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAApplicationLibraryServices/FileExists", RequestNamespace="http://bridaTix.com/IAApplicationLibraryServices/", ResponseNamespace="http://bridaTix.com/IAApplicationLibraryServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool FileExists(int yref, string onCentral) {
            object[] results = this.Invoke("FileExists", new object[] {yref, onCentral});
            return ((bool)(results[0]));
        }
    }
}
