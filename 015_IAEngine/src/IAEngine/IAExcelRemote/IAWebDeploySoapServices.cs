/*
 * Client-side proxy that exposes each operation of a SOAP web service in two ways: as a blocking
 * method, and as a Begin/End pair for asynchronous use. Each blocking method packs its arguments
 * into an object array in declaration order and passes it, with the operation's name, to the base
 * class Invoke. Invoke serializes a document/literal, wrapped request, posts it to Url and returns
 * the deserialized reply as an object array. For operations with a result, slot 0 holds the return
 * value, and later slots hold the ref and out parameters in declaration order; the code casts each
 * slot back to its declared type. The End methods unpack the reply the same way, once it is
 * collected with the IAsyncResult from the matching Begin call.
 */
namespace IAEngine.IAExcelRemote {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="IAWebDeploySoapServicesSoap", Namespace="http://bridaTix.com/IAWebDeploymentServices/")]
    public class IAWebDeploySoapServices : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <remarks/>
        public IAWebDeploySoapServices() {
            // This is only a default. The base class reads Url each time a request is sent, so
            // assigning another endpoint after construction redirects every later operation on
            // this instance, both blocking and asynchronous.
            this.Url = "http://localhost/IAWebDeploymentServices/IAWebDeploymentServices.asmx";
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/BatchStatus", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string[] BatchStatus(int bref) {
            // The string passed to Invoke must equal this method's own name. Invoke looks up the
            // SOAP action, namespaces and binding style in the attribute above by that name, and
            // throws instead of sending if no such method exists. Renaming the method without
            // changing this string breaks the call.
            object[] results = this.Invoke("BatchStatus", new object[] {
                        bref});
            // The reply carries no out parameters, so slot 0 holds the whole result. A null
            // element passes through the reference cast unchanged, so callers must handle a null
            // array.
            return ((string[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginBatchStatus(int bref, System.AsyncCallback callback, object asyncState) {
            // Sends the same request without blocking. The callback runs when the reply arrives,
            // and asyncState is stored on the returned IAsyncResult for the callback to read back.
            // The result exists only after EndBatchStatus is called with that IAsyncResult.
            return this.BeginInvoke("BatchStatus", new object[] {
                        bref}, callback, asyncState);
        }
        
        /// <remarks/>
        public string[] EndBatchStatus(System.IAsyncResult asyncResult) {
            // EndInvoke blocks until this request's reply is in. It also rethrows any SOAP fault
            // or transport error raised while the request ran, so failures on the asynchronous
            // path surface here, not in BeginBatchStatus.
            object[] results = this.EndInvoke(asyncResult);
            return ((string[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/SubmitBatch", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string[] SubmitBatch(string yref, string s, string aUrl, string fUrl) {
            // With the wrapped parameter style, each request element is named after its parameter.
            // Renaming or reordering yref, s, aUrl or fUrl therefore changes the message the
            // service receives, even though this array only fixes the order.
            object[] results = this.Invoke("SubmitBatch", new object[] {
                        yref,
                        s,
                        aUrl,
                        fUrl});
            // Like BatchStatus, this returns only slot 0. The service's string array reaches the
            // caller as is, and this code checks neither its length nor its contents.
            return ((string[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSubmitBatch(string yref, string s, string aUrl, string fUrl, System.AsyncCallback callback, object asyncState) {
            // Sends the same four arguments, in the same order as SubmitBatch. Because Invoke
            // finds its metadata by the name passed in, this asynchronous form uses the attribute
            // on SubmitBatch even though it has none of its own.
            return this.BeginInvoke("SubmitBatch", new object[] {
                        yref,
                        s,
                        aUrl,
                        fUrl}, callback, asyncState);
        }
        
        /// <remarks/>
        public string[] EndSubmitBatch(System.IAsyncResult asyncResult) {
            // Unpacks the reply exactly as the blocking form does, so both ways of calling
            // SubmitBatch give the same array.
            object[] results = this.EndInvoke(asyncResult);
            return ((string[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/ReportFile", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ReportFile(int bref) {
            // The only argument is the int; it is boxed into the request array and serialized as
            // an XML integer element.
            object[] results = this.Invoke("ReportFile", new object[] {
                        bref});
            // The service returns a single string rather than an array. The cast lets null
            // through, so an empty reply reaches the caller as null.
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginReportFile(int bref, System.AsyncCallback callback, object asyncState) {
            // Asynchronous form of ReportFile. Nothing is returned until EndReportFile collects
            // the reply.
            return this.BeginInvoke("ReportFile", new object[] {
                        bref}, callback, asyncState);
        }
        
        /// <remarks/>
        public string EndReportFile(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/GetReadyHint", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int GetReadyHint(string yref, int bref, string aName, int onSheet) {
            // Mixes string and int arguments. Each keeps its declared type in the array, so the
            // serializer writes each in its own XML form.
            object[] results = this.Invoke("GetReadyHint", new object[] {
                        yref,
                        bref,
                        aName,
                        onSheet});
            // Unboxing slot 0 needs it to hold a boxed int. The serializer produces one from the
            // reply because the declared return type is int.
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetReadyHint(string yref, int bref, string aName, int onSheet, System.AsyncCallback callback, object asyncState) {
            // Starts the same request; EndGetReadyHint returns the same int.
            return this.BeginInvoke("GetReadyHint", new object[] {
                        yref,
                        bref,
                        aName,
                        onSheet}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndGetReadyHint(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/RunReportSet", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool RunReportSet(string yref, int bref, string aName, string target_subdir, out string err) {
            // Four values go out, and the reply has two parts: the bool result in slot 0 and err
            // in slot 1.
            object[] results = this.Invoke("RunReportSet", new object[] {
                        yref,
                        bref,
                        aName,
                        target_subdir});
            // An out parameter must be assigned before the method returns, so err is filled first.
            // The string comes from the same reply as the bool, whichever value that bool has.
            err = ((string)(results[1]));
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginRunReportSet(string yref, int bref, string aName, string target_subdir, System.AsyncCallback callback, object asyncState) {
            // There is no err parameter here, because out values exist only once the reply is
            // back. err is delivered by EndRunReportSet instead.
            return this.BeginInvoke("RunReportSet", new object[] {
                        yref,
                        bref,
                        aName,
                        target_subdir}, callback, asyncState);
        }
        
        /// <remarks/>
        public bool EndRunReportSet(System.IAsyncResult asyncResult, out string err) {
            // Same slot layout as the blocking call: slot 1 goes to err and slot 0 to the return
            // value.
            object[] results = this.EndInvoke(asyncResult);
            err = ((string)(results[1]));
            return ((bool)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/FindMember", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int FindMember(string yref, int bref, string aName, string qName, string dName, string mName, out string[] m) {
            // Six inputs go out. The reply brings back the int result plus the array m, which is
            // not part of the request.
            object[] results = this.Invoke("FindMember", new object[] {
                        yref,
                        bref,
                        aName,
                        qName,
                        dName,
                        mName});
            // m is read from slot 1, the first slot after the return value, because it is the
            // method's only out parameter.
            m = ((string[])(results[1]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginFindMember(string yref, int bref, string aName, string qName, string dName, string mName, System.AsyncCallback callback, object asyncState) {
            // Sends the same six inputs; m is collected through EndFindMember.
            return this.BeginInvoke("FindMember", new object[] {
                        yref,
                        bref,
                        aName,
                        qName,
                        dName,
                        mName}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndFindMember(System.IAsyncResult asyncResult, out string[] m) {
            // Same layout as FindMember: slot 0 is the int, slot 1 the array.
            object[] results = this.EndInvoke(asyncResult);
            m = ((string[])(results[1]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/NavigateDim", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int NavigateDim(string yref, int bref, string aName, string qName, string dName, string action, out string aMember) {
            // The action string is sent as an ordinary input. The member string comes back
            // separately as an out value.
            object[] results = this.Invoke("NavigateDim", new object[] {
                        yref,
                        bref,
                        aName,
                        qName,
                        dName,
                        action});
            // aMember is the only out parameter, so it takes slot 1.
            aMember = ((string)(results[1]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginNavigateDim(string yref, int bref, string aName, string qName, string dName, string action, System.AsyncCallback callback, object asyncState) {
            // Starts NavigateDim without blocking; aMember is available only from EndNavigateDim.
            return this.BeginInvoke("NavigateDim", new object[] {
                        yref,
                        bref,
                        aName,
                        qName,
                        dName,
                        action}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndNavigateDim(System.IAsyncResult asyncResult, out string aMember) {
            object[] results = this.EndInvoke(asyncResult);
            aMember = ((string)(results[1]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/CollectQueryDetails", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int CollectQueryDetails(string yref, int bref, string aName, string qName, ref int[] paging, out string qTitle, out string[] slice) {
            // paging is a ref parameter: its current array goes into the request, and the reply's
            // copy replaces it. If a caller passes array A, afterwards paging refers to the array
            // decoded from the reply. This code never writes into A itself.
            object[] results = this.Invoke("CollectQueryDetails", new object[] {
                        yref,
                        bref,
                        aName,
                        qName,
                        paging});
            // ref and out parameters share one sequence of reply slots in declaration order. Here
            // that is paging in slot 1, qTitle in slot 2 and slice in slot 3; reordering these
            // parameters means renumbering the slots.
            paging = ((int[])(results[1]));
            qTitle = ((string)(results[2]));
            slice = ((string[])(results[3]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginCollectQueryDetails(string yref, int bref, string aName, string qName, int[] paging, System.AsyncCallback callback, object asyncState) {
            // paging is taken by value, since the updated array can only come back once the reply
            // arrives. EndCollectQueryDetails returns it as an out.
            return this.BeginInvoke("CollectQueryDetails", new object[] {
                        yref,
                        bref,
                        aName,
                        qName,
                        paging}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndCollectQueryDetails(System.IAsyncResult asyncResult, out int[] paging, out string qTitle, out string[] slice) {
            // In the End form, paging turns from ref into out. The caller gets the reply's array,
            // and the array passed to the Begin call is left as it was.
            object[] results = this.EndInvoke(asyncResult);
            paging = ((int[])(results[1]));
            qTitle = ((string)(results[2]));
            slice = ((string[])(results[3]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/GetRSValues", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int GetRSValues(string yref, int bref, string aName, string rsPath, string rsRef, string rsParam, out int sel_idx, out string rsPrompt, out string[] rsCaptions, out string[] rsValues) {
            // Six inputs go out. Four out values come back after the int result, in slots 1 to 4
            // in declaration order.
            object[] results = this.Invoke("GetRSValues", new object[] {
                        yref,
                        bref,
                        aName,
                        rsPath,
                        rsRef,
                        rsParam});
            // sel_idx is unboxed from slot 1 and needs a boxed int there. The two string arrays
            // are cast separately; nothing here checks that rsCaptions and rsValues have the same
            // length.
            sel_idx = ((int)(results[1]));
            rsPrompt = ((string)(results[2]));
            rsCaptions = ((string[])(results[3]));
            rsValues = ((string[])(results[4]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetRSValues(string yref, int bref, string aName, string rsPath, string rsRef, string rsParam, System.AsyncCallback callback, object asyncState) {
            // Starts GetRSValues; all four out values are collected in EndGetRSValues.
            return this.BeginInvoke("GetRSValues", new object[] {
                        yref,
                        bref,
                        aName,
                        rsPath,
                        rsRef,
                        rsParam}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndGetRSValues(System.IAsyncResult asyncResult, out int sel_idx, out string rsPrompt, out string[] rsCaptions, out string[] rsValues) {
            // Same slot order as the blocking form: sel_idx, rsPrompt, rsCaptions, rsValues.
            object[] results = this.EndInvoke(asyncResult);
            sel_idx = ((int)(results[1]));
            rsPrompt = ((string)(results[2]));
            rsCaptions = ((string[])(results[3]));
            rsValues = ((string[])(results[4]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/GetRSParams", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int GetRSParams(string yref, int bref, string aName, string rsPath, string rsRef, out string[] rsParams) {
            // Five inputs; one array comes back after the int result.
            object[] results = this.Invoke("GetRSParams", new object[] {
                        yref,
                        bref,
                        aName,
                        rsPath,
                        rsRef});
            // rsParams is the only out value, so it sits in slot 1. It is an array, whereas
            // ChangeRSReport sends its rsParams as a single string.
            rsParams = ((string[])(results[1]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetRSParams(string yref, int bref, string aName, string rsPath, string rsRef, System.AsyncCallback callback, object asyncState) {
            // Asynchronous form; rsParams is delivered by EndGetRSParams.
            return this.BeginInvoke("GetRSParams", new object[] {
                        yref,
                        bref,
                        aName,
                        rsPath,
                        rsRef}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndGetRSParams(System.IAsyncResult asyncResult, out string[] rsParams) {
            object[] results = this.EndInvoke(asyncResult);
            rsParams = ((string[])(results[1]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/GetRSReports", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int GetRSReports(string yref, int bref, string aName, out string[] rsPaths, out string[] rsRefs) {
            // Three inputs; the reply holds the int result and two arrays.
            object[] results = this.Invoke("GetRSReports", new object[] {
                        yref,
                        bref,
                        aName});
            // rsPaths and rsRefs come from separate slots, 1 and 2, and are cast separately. This
            // code neither pairs them by index nor checks their lengths.
            rsPaths = ((string[])(results[1]));
            rsRefs = ((string[])(results[2]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetRSReports(string yref, int bref, string aName, System.AsyncCallback callback, object asyncState) {
            // Starts GetRSReports; both arrays come back only through EndGetRSReports.
            return this.BeginInvoke("GetRSReports", new object[] {
                        yref,
                        bref,
                        aName}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndGetRSReports(System.IAsyncResult asyncResult, out string[] rsPaths, out string[] rsRefs) {
            // Same unpacking as GetRSReports: slot 1 becomes rsPaths and slot 2 becomes rsRefs.
            object[] results = this.EndInvoke(asyncResult);
            rsPaths = ((string[])(results[1]));
            rsRefs = ((string[])(results[2]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/ChangeRSReport", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int ChangeRSReport(string yref, int bref, string aName, string rsPath, string rsParams, string rsRef) {
            // Six inputs go out in declaration order. rsParams is placed before rsRef here, the
            // reverse of GetRSValues, so arguments cannot be moved between the two calls by
            // position.
            object[] results = this.Invoke("ChangeRSReport", new object[] {
                        yref,
                        bref,
                        aName,
                        rsPath,
                        rsParams,
                        rsRef});
            // Only the int result comes back; nothing else in the reply is read.
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginChangeRSReport(string yref, int bref, string aName, string rsPath, string rsParams, string rsRef, System.AsyncCallback callback, object asyncState) {
            // Asynchronous form of ChangeRSReport, with the same argument order.
            return this.BeginInvoke("ChangeRSReport", new object[] {
                        yref,
                        bref,
                        aName,
                        rsPath,
                        rsParams,
                        rsRef}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndChangeRSReport(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/GetMembers", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int GetMembers(string yref, int bref, string aName, string qName, string dName, string mName, bool expand, string[] slicechanges, out string[] aMembers, out string[] slice) {
            // Eight inputs go out, including the expand flag and the slicechanges array. Two
            // arrays come back after the int result.
            object[] results = this.Invoke("GetMembers", new object[] {
                        yref,
                        bref,
                        aName,
                        qName,
                        dName,
                        mName,
                        expand,
                        slicechanges});
            // aMembers and slice are the two out parameters, so they take slots 1 and 2.
            aMembers = ((string[])(results[1]));
            slice = ((string[])(results[2]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginGetMembers(string yref, int bref, string aName, string qName, string dName, string mName, bool expand, string[] slicechanges, System.AsyncCallback callback, object asyncState) {
            // Starts GetMembers; both arrays are collected through EndGetMembers.
            return this.BeginInvoke("GetMembers", new object[] {
                        yref,
                        bref,
                        aName,
                        qName,
                        dName,
                        mName,
                        expand,
                        slicechanges}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndGetMembers(System.IAsyncResult asyncResult, out string[] aMembers, out string[] slice) {
            // Same slot mapping as the blocking GetMembers.
            object[] results = this.EndInvoke(asyncResult);
            aMembers = ((string[])(results[1]));
            slice = ((string[])(results[2]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/PublishQuery", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int PublishQuery(string yref, int bref, string aName, ref string qName, string[] href, string[] slicechanges, string drillon, ref int[] paging, out string qTitle, out string[] slice, out string aResponse) {
            // qName and paging are both ref parameters, so both are sent and both are replaced
            // from the reply. Counting them with the three outs in declaration order gives qName
            // slot 1, paging 2, qTitle 3, slice 4 and aResponse 5.
            object[] results = this.Invoke("PublishQuery", new object[] {
                        yref,
                        bref,
                        aName,
                        qName,
                        href,
                        slicechanges,
                        drillon,
                        paging});
            // qName is overwritten with the reply's value. A caller that passed one name may
            // therefore read a different name, or null, afterwards.
            qName = ((string)(results[1]));
            paging = ((int[])(results[2]));
            qTitle = ((string)(results[3]));
            slice = ((string[])(results[4]));
            aResponse = ((string)(results[5]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginPublishQuery(string yref, int bref, string aName, string qName, string[] href, string[] slicechanges, string drillon, int[] paging, System.AsyncCallback callback, object asyncState) {
            // qName and paging are passed by value here. Their updated values come back only
            // through EndPublishQuery, where both are outs.
            return this.BeginInvoke("PublishQuery", new object[] {
                        yref,
                        bref,
                        aName,
                        qName,
                        href,
                        slicechanges,
                        drillon,
                        paging}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndPublishQuery(System.IAsyncResult asyncResult, out string qName, out int[] paging, out string qTitle, out string[] slice, out string aResponse) {
            // Same five slots as PublishQuery, so the blocking and asynchronous paths give
            // identical outputs.
            object[] results = this.EndInvoke(asyncResult);
            qName = ((string)(results[1]));
            paging = ((int[])(results[2]));
            qTitle = ((string)(results[3]));
            slice = ((string[])(results[4]));
            aResponse = ((string)(results[5]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/RunQueryChart", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int RunQueryChart(string yref, int bref, string aName, string chartname, out string aResponse) {
            // Four inputs, including chartname; aResponse comes back after the int result.
            object[] results = this.Invoke("RunQueryChart", new object[] {
                        yref,
                        bref,
                        aName,
                        chartname});
            // aResponse is the only out parameter and takes slot 1.
            aResponse = ((string)(results[1]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginRunQueryChart(string yref, int bref, string aName, string chartname, System.AsyncCallback callback, object asyncState) {
            // Starts RunQueryChart; aResponse is available from EndRunQueryChart.
            return this.BeginInvoke("RunQueryChart", new object[] {
                        yref,
                        bref,
                        aName,
                        chartname}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndRunQueryChart(System.IAsyncResult asyncResult, out string aResponse) {
            object[] results = this.EndInvoke(asyncResult);
            aResponse = ((string)(results[1]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/RunQueryHTML", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int RunQueryHTML(string yref, int bref, string aName, string sName, ref string qName, string[] href, string[] slicechanges, string drillon, ref int[] paging, out string qTitle, out string[] slice, out string[] filelist, out string[] filecontent, out string[] chartlist, out string[] sheetlist, out string[] rslist, out string[] rsrefs, out string aResponse) {
            // Nine inputs go out, with qName and paging as ref parameters. The reply has twelve
            // slots: the int result, then qName, paging, qTitle, slice, filelist, filecontent,
            // chartlist, sheetlist, rslist, rsrefs and aResponse.
            object[] results = this.Invoke("RunQueryHTML", new object[] {
                        yref,
                        bref,
                        aName,
                        sName,
                        qName,
                        href,
                        slicechanges,
                        drillon,
                        paging});
            qName = ((string)(results[1]));
            paging = ((int[])(results[2]));
            qTitle = ((string)(results[3]));
            slice = ((string[])(results[4]));
            // filelist and filecontent arrive as separate arrays in slots 5 and 6. Any link
            // between their entries is not enforced here; both are only cast.
            filelist = ((string[])(results[5]));
            filecontent = ((string[])(results[6]));
            chartlist = ((string[])(results[7]));
            sheetlist = ((string[])(results[8]));
            // rslist and rsrefs come from slots 9 and 10, in the same way as rsPaths and rsRefs in
            // GetRSReports.
            rslist = ((string[])(results[9]));
            rsrefs = ((string[])(results[10]));
            aResponse = ((string)(results[11]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginRunQueryHTML(string yref, int bref, string aName, string sName, string qName, string[] href, string[] slicechanges, string drillon, int[] paging, System.AsyncCallback callback, object asyncState) {
            // qName and paging are sent by value; their replacements come back only through
            // EndRunQueryHTML.
            return this.BeginInvoke("RunQueryHTML", new object[] {
                        yref,
                        bref,
                        aName,
                        sName,
                        qName,
                        href,
                        slicechanges,
                        drillon,
                        paging}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndRunQueryHTML(System.IAsyncResult asyncResult, out string qName, out int[] paging, out string qTitle, out string[] slice, out string[] filelist, out string[] filecontent, out string[] chartlist, out string[] sheetlist, out string[] rslist, out string[] rsrefs, out string aResponse) {
            // Uses the same twelve-slot layout as RunQueryHTML. Any change to the outputs must be
            // made in both places.
            object[] results = this.EndInvoke(asyncResult);
            qName = ((string)(results[1]));
            paging = ((int[])(results[2]));
            qTitle = ((string)(results[3]));
            slice = ((string[])(results[4]));
            filelist = ((string[])(results[5]));
            filecontent = ((string[])(results[6]));
            chartlist = ((string[])(results[7]));
            sheetlist = ((string[])(results[8]));
            rslist = ((string[])(results[9]));
            rsrefs = ((string[])(results[10]));
            aResponse = ((string)(results[11]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/RunQueryFullHTML", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int RunQueryFullHTML(string yref, string u, string pw, int bref, string aName, int onSheet, ref string qName, string[] href, string[] slicechanges, string drillon, ref int[] paging, out string qTitle, out string[] slice, out string[] filelist, out string[] filecontent, out string[] chartlist, out string[] sheetlist, out string[] rslist, out string[] rsrefs, out string aResponse) {
            // Eleven inputs go out. Compared with RunQueryHTML, this adds u, pw and onSheet and
            // drops sName, but the reply layout of twelve slots is the same.
            object[] results = this.Invoke("RunQueryFullHTML", new object[] {
                        yref,
                        u,
                        pw,
                        bref,
                        aName,
                        onSheet,
                        qName,
                        href,
                        slicechanges,
                        drillon,
                        paging});
            // The unpacking from here on matches RunQueryHTML slot for slot. Slot 1 is qName and
            // slot 11 is aResponse.
            qName = ((string)(results[1]));
            paging = ((int[])(results[2]));
            qTitle = ((string)(results[3]));
            slice = ((string[])(results[4]));
            filelist = ((string[])(results[5]));
            filecontent = ((string[])(results[6]));
            chartlist = ((string[])(results[7]));
            sheetlist = ((string[])(results[8]));
            rslist = ((string[])(results[9]));
            rsrefs = ((string[])(results[10]));
            aResponse = ((string)(results[11]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginRunQueryFullHTML(string yref, string u, string pw, int bref, string aName, int onSheet, string qName, string[] href, string[] slicechanges, string drillon, int[] paging, System.AsyncCallback callback, object asyncState) {
            // Sends the same eleven arguments; the ref values come back through
            // EndRunQueryFullHTML.
            return this.BeginInvoke("RunQueryFullHTML", new object[] {
                        yref,
                        u,
                        pw,
                        bref,
                        aName,
                        onSheet,
                        qName,
                        href,
                        slicechanges,
                        drillon,
                        paging}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndRunQueryFullHTML(System.IAsyncResult asyncResult, out string qName, out int[] paging, out string qTitle, out string[] slice, out string[] filelist, out string[] filecontent, out string[] chartlist, out string[] sheetlist, out string[] rslist, out string[] rsrefs, out string aResponse) {
            // Same slot layout as RunQueryFullHTML and RunQueryHTML.
            object[] results = this.EndInvoke(asyncResult);
            qName = ((string)(results[1]));
            paging = ((int[])(results[2]));
            qTitle = ((string)(results[3]));
            slice = ((string[])(results[4]));
            filelist = ((string[])(results[5]));
            filecontent = ((string[])(results[6]));
            chartlist = ((string[])(results[7]));
            sheetlist = ((string[])(results[8]));
            rslist = ((string[])(results[9]));
            rsrefs = ((string[])(results[10]));
            aResponse = ((string)(results[11]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/RunQuery", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int RunQuery(string yref, string u, string pw, int bref, string aName, ref string qName, string[] href, string[] slicechanges, string drillon, ref int[] paging, out string qTitle, out string[] slice, out string aResponse) {
            // Ten inputs go out, including u and pw. The reply has the same six slots as
            // PublishQuery, with qName and paging as ref parameters.
            object[] results = this.Invoke("RunQuery", new object[] {
                        yref,
                        u,
                        pw,
                        bref,
                        aName,
                        qName,
                        href,
                        slicechanges,
                        drillon,
                        paging});
            // qName and paging are replaced from slots 1 and 2, and the out values follow in slots
            // 3 to 5.
            qName = ((string)(results[1]));
            paging = ((int[])(results[2]));
            qTitle = ((string)(results[3]));
            slice = ((string[])(results[4]));
            aResponse = ((string)(results[5]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginRunQuery(string yref, string u, string pw, int bref, string aName, string qName, string[] href, string[] slicechanges, string drillon, int[] paging, System.AsyncCallback callback, object asyncState) {
            // Starts RunQuery; qName and paging are by value here and come back as outs from
            // EndRunQuery.
            return this.BeginInvoke("RunQuery", new object[] {
                        yref,
                        u,
                        pw,
                        bref,
                        aName,
                        qName,
                        href,
                        slicechanges,
                        drillon,
                        paging}, callback, asyncState);
        }
        
        /// <remarks/>
        public int EndRunQuery(System.IAsyncResult asyncResult, out string qName, out int[] paging, out string qTitle, out string[] slice, out string aResponse) {
            // Same six-slot unpacking as RunQuery.
            object[] results = this.EndInvoke(asyncResult);
            qName = ((string)(results[1]));
            paging = ((int[])(results[2]));
            qTitle = ((string)(results[3]));
            slice = ((string[])(results[4]));
            aResponse = ((string)(results[5]));
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/SessionEnd", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void SessionEnd(string aSessionId) {
            // The operation returns nothing, so the result array is discarded. Invoke still throws
            // if the service answers with a fault.
            this.Invoke("SessionEnd", new object[] {
                        aSessionId});
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginSessionEnd(string aSessionId, System.AsyncCallback callback, object asyncState) {
            // Asynchronous form of SessionEnd; errors are reported only when EndSessionEnd is
            // called.
            return this.BeginInvoke("SessionEnd", new object[] {
                        aSessionId}, callback, asyncState);
        }
        
        /// <remarks/>
        public void EndSessionEnd(System.IAsyncResult asyncResult) {
            // Nothing is read from the reply. Calling this is still the only way to wait for
            // completion and see any failure.
            this.EndInvoke(asyncResult);
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/WhatPort", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public int WhatPort() {
            // The operation takes no arguments, but Invoke still needs an array, so an empty one
            // is passed.
            object[] results = this.Invoke("WhatPort", new object[0]);
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginWhatPort(System.AsyncCallback callback, object asyncState) {
            // Same empty argument array; the int comes back through EndWhatPort.
            return this.BeginInvoke("WhatPort", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public int EndWhatPort(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((int)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/WhoAreYou", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string WhoAreYou() {
            // No arguments; the reply holds a single string in slot 0.
            object[] results = this.Invoke("WhoAreYou", new object[0]);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginWhoAreYou(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("WhoAreYou", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public string EndWhoAreYou(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/WhereAreYou", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string WhereAreYou() {
            // No arguments; like WhoAreYou, the reply holds a single string in slot 0.
            object[] results = this.Invoke("WhereAreYou", new object[0]);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginWhereAreYou(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("WhereAreYou", new object[0], callback, asyncState);
        }
        
        /// <remarks/>
        public string EndWhereAreYou(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/AcceptClientResponse", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        public byte[] AcceptClientResponse([System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] byte[] clientResponse, string yref) {
            // The byte array is sent as base64 text, because of the attribute on the parameter.
            // The returned bytes are decoded back from base64 by the attribute on the return
            // value, so callers only ever deal with raw bytes.
            object[] results = this.Invoke("AcceptClientResponse", new object[] {
                        clientResponse,
                        yref});
            return ((byte[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginAcceptClientResponse(byte[] clientResponse, string yref, System.AsyncCallback callback, object asyncState) {
            // This form carries no base64 attributes of its own. The encoding still applies
            // because the request is built from the metadata of AcceptClientResponse, which is
            // found by that name.
            return this.BeginInvoke("AcceptClientResponse", new object[] {
                        clientResponse,
                        yref}, callback, asyncState);
        }
        
        /// <remarks/>
        public byte[] EndAcceptClientResponse(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((byte[])(results[0]));
        }
        
        /// <remarks/>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/IAWebDeploymentServices/AcceptAuthenticateRequest", RequestNamespace="http://bridaTix.com/IAWebDeploymentServices/", ResponseNamespace="http://bridaTix.com/IAWebDeploymentServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        public byte[] AcceptAuthenticateRequest([System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] byte[] authenticateRequest, string u, string pw, string yref) {
            // The byte array goes out as base64, followed by the strings u, pw and yref in
            // declaration order. The reply is a single byte array, also base64-decoded.
            object[] results = this.Invoke("AcceptAuthenticateRequest", new object[] {
                        authenticateRequest,
                        u,
                        pw,
                        yref});
            return ((byte[])(results[0]));
        }
        
        /// <remarks/>
        public System.IAsyncResult BeginAcceptAuthenticateRequest(byte[] authenticateRequest, string u, string pw, string yref, System.AsyncCallback callback, object asyncState) {
            // Asynchronous form; it uses the encoding declared on AcceptAuthenticateRequest, found
            // by name as in the other pairs.
            return this.BeginInvoke("AcceptAuthenticateRequest", new object[] {
                        authenticateRequest,
                        u,
                        pw,
                        yref}, callback, asyncState);
        }
        
        /// <remarks/>
        public byte[] EndAcceptAuthenticateRequest(System.IAsyncResult asyncResult) {
            // Returns the decoded bytes from slot 0 once the reply is in, or rethrows the error
            // that ended the request.
            object[] results = this.EndInvoke(asyncResult);
            return ((byte[])(results[0]));
        }
    }
}
