namespace EltaTix {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="EltaTixServiceSoap", Namespace="http://bridaTix.com/EltaTixServices/")]
    public class EltaTixService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback WhoAreYouOperationCompleted;
        
        private System.Threading.SendOrPostCallback WhereAreYouOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLoggingOptionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback WillLogOperationCompleted;
        
        private System.Threading.SendOrPostCallback SendToLogOperationCompleted;
        
        private System.Threading.SendOrPostCallback EventToLogOperationCompleted;
        
        private System.Threading.SendOrPostCallback ExceptionToLogOperationCompleted;
        
        private System.Threading.SendOrPostCallback LastAsEventsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetEntryOperationCompleted;
        
        public EltaTixService() {
            this.Url = "http://localhost/EltaTixService/EltaTixService.asmx";
        }
        
        public event WhoAreYouCompletedEventHandler WhoAreYouCompleted;
        
        public event WhereAreYouCompletedEventHandler WhereAreYouCompleted;
        
        public event GetLoggingOptionsCompletedEventHandler GetLoggingOptionsCompleted;
        
        public event WillLogCompletedEventHandler WillLogCompleted;
        
        public event SendToLogCompletedEventHandler SendToLogCompleted;
        
        public event EventToLogCompletedEventHandler EventToLogCompleted;
        
        public event ExceptionToLogCompletedEventHandler ExceptionToLogCompleted;
        
        public event LastAsEventsCompletedEventHandler LastAsEventsCompleted;

        public event GetEntryCompletedEventHandler GetEntryCompleted;
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/EltaTixServices/WhoAreYou", RequestNamespace="http://bridaTix.com/EltaTixServices/", ResponseNamespace="http://bridaTix.com/EltaTixServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string WhoAreYou() {
            object[] results = this.Invoke("WhoAreYou", new object[0]);
            return ((string)(results[0]));
        }
        
        public System.IAsyncResult BeginWhoAreYou(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("WhoAreYou", new object[0], callback, asyncState);
        }
        
        public string EndWhoAreYou(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        public void WhoAreYouAsync() {
            this.WhoAreYouAsync(null);
        }
        
        public void WhoAreYouAsync(object userState) {
            if ((this.WhoAreYouOperationCompleted == null)) {
                this.WhoAreYouOperationCompleted = new System.Threading.SendOrPostCallback(this.OnWhoAreYouOperationCompleted);
            }
            this.InvokeAsync("WhoAreYou", new object[0], this.WhoAreYouOperationCompleted, userState);
        }
        
        private void OnWhoAreYouOperationCompleted(object arg) {
            if ((this.WhoAreYouCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.WhoAreYouCompleted(this, new WhoAreYouCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/EltaTixServices/WhereAreYou", RequestNamespace="http://bridaTix.com/EltaTixServices/", ResponseNamespace="http://bridaTix.com/EltaTixServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string WhereAreYou() {
            object[] results = this.Invoke("WhereAreYou", new object[0]);
            return ((string)(results[0]));
        }
        
        public System.IAsyncResult BeginWhereAreYou(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("WhereAreYou", new object[0], callback, asyncState);
        }
        
        public string EndWhereAreYou(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((string)(results[0]));
        }
        
        public void WhereAreYouAsync() {
            this.WhereAreYouAsync(null);
        }
        
        public void WhereAreYouAsync(object userState) {
            if ((this.WhereAreYouOperationCompleted == null)) {
                this.WhereAreYouOperationCompleted = new System.Threading.SendOrPostCallback(this.OnWhereAreYouOperationCompleted);
            }
            this.InvokeAsync("WhereAreYou", new object[0], this.WhereAreYouOperationCompleted, userState);
        }
        
        private void OnWhereAreYouOperationCompleted(object arg) {
            if ((this.WhereAreYouCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.WhereAreYouCompleted(this, new WhereAreYouCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/EltaTixServices/GetLoggingOptions", RequestNamespace="http://bridaTix.com/EltaTixServices/", ResponseNamespace="http://bridaTix.com/EltaTixServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void GetLoggingOptions() {
            this.Invoke("GetLoggingOptions", new object[0]);
        }
        
        public System.IAsyncResult BeginGetLoggingOptions(System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetLoggingOptions", new object[0], callback, asyncState);
        }
        
        public void EndGetLoggingOptions(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void GetLoggingOptionsAsync() {
            this.GetLoggingOptionsAsync(null);
        }
        
        public void GetLoggingOptionsAsync(object userState) {
            if ((this.GetLoggingOptionsOperationCompleted == null)) {
                this.GetLoggingOptionsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetLoggingOptionsOperationCompleted);
            }
            this.InvokeAsync("GetLoggingOptions", new object[0], this.GetLoggingOptionsOperationCompleted, userState);
        }
        
        private void OnGetLoggingOptionsOperationCompleted(object arg) {
            if ((this.GetLoggingOptionsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetLoggingOptionsCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/EltaTixServices/WillLog", RequestNamespace="http://bridaTix.com/EltaTixServices/", ResponseNamespace="http://bridaTix.com/EltaTixServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool WillLog(GalteTixType T) {
            object[] results = this.Invoke("WillLog", new object[] {
                        T});
            return ((bool)(results[0]));
        }
        
        public System.IAsyncResult BeginWillLog(GalteTixType T, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("WillLog", new object[] {
                        T}, callback, asyncState);
        }
        
        public bool EndWillLog(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((bool)(results[0]));
        }
        
        public void WillLogAsync(GalteTixType T) {
            this.WillLogAsync(T, null);
        }
        
        public void WillLogAsync(GalteTixType T, object userState) {
            if ((this.WillLogOperationCompleted == null)) {
                this.WillLogOperationCompleted = new System.Threading.SendOrPostCallback(this.OnWillLogOperationCompleted);
            }
            this.InvokeAsync("WillLog", new object[] {
                        T}, this.WillLogOperationCompleted, userState);
        }
        
        private void OnWillLogOperationCompleted(object arg) {
            if ((this.WillLogCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.WillLogCompleted(this, new WillLogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/EltaTixServices/SendToLog", RequestNamespace="http://bridaTix.com/EltaTixServices/", ResponseNamespace="http://bridaTix.com/EltaTixServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void SendToLog(LogEvent _e) {
            this.Invoke("SendToLog", new object[] {
                        _e});
        }
        
        public System.IAsyncResult BeginSendToLog(LogEvent _e, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("SendToLog", new object[] {
                        _e}, callback, asyncState);
        }
        
        public void EndSendToLog(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void SendToLogAsync(LogEvent _e) {
            this.SendToLogAsync(_e, null);
        }
        
        public void SendToLogAsync(LogEvent _e, object userState) {
            if ((this.SendToLogOperationCompleted == null)) {
                this.SendToLogOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSendToLogOperationCompleted);
            }
            this.InvokeAsync("SendToLog", new object[] {
                        _e}, this.SendToLogOperationCompleted, userState);
        }
        
        private void OnSendToLogOperationCompleted(object arg) {
            if ((this.SendToLogCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.SendToLogCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/EltaTixServices/EventToLog", RequestNamespace="http://bridaTix.com/EltaTixServices/", ResponseNamespace="http://bridaTix.com/EltaTixServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void EventToLog(LogEvent _e) {
            this.Invoke("EventToLog", new object[] {
                        _e});
        }
        
        public System.IAsyncResult BeginEventToLog(LogEvent _e, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("EventToLog", new object[] {
                        _e}, callback, asyncState);
        }
        
        public void EndEventToLog(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void EventToLogAsync(LogEvent _e) {
            this.EventToLogAsync(_e, null);
        }
        
        public void EventToLogAsync(LogEvent _e, object userState) {
            if ((this.EventToLogOperationCompleted == null)) {
                this.EventToLogOperationCompleted = new System.Threading.SendOrPostCallback(this.OnEventToLogOperationCompleted);
            }
            this.InvokeAsync("EventToLog", new object[] {
                        _e}, this.EventToLogOperationCompleted, userState);
        }
        
        private void OnEventToLogOperationCompleted(object arg) {
            if ((this.EventToLogCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.EventToLogCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/EltaTixServices/ExceptionToLog", RequestNamespace="http://bridaTix.com/EltaTixServices/", ResponseNamespace="http://bridaTix.com/EltaTixServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void ExceptionToLog(LogEvent _e) {
            this.Invoke("ExceptionToLog", new object[] {
                        _e});
        }
        
        public System.IAsyncResult BeginExceptionToLog(LogEvent _e, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("ExceptionToLog", new object[] {
                        _e}, callback, asyncState);
        }
        
        public void EndExceptionToLog(System.IAsyncResult asyncResult) {
            this.EndInvoke(asyncResult);
        }
        
        public void ExceptionToLogAsync(LogEvent _e) {
            this.ExceptionToLogAsync(_e, null);
        }
        
        public void ExceptionToLogAsync(LogEvent _e, object userState) {
            if ((this.ExceptionToLogOperationCompleted == null)) {
                this.ExceptionToLogOperationCompleted = new System.Threading.SendOrPostCallback(this.OnExceptionToLogOperationCompleted);
            }
            this.InvokeAsync("ExceptionToLog", new object[] {
                        _e}, this.ExceptionToLogOperationCompleted, userState);
        }
        
        private void OnExceptionToLogOperationCompleted(object arg) {
            if ((this.ExceptionToLogCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ExceptionToLogCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/EltaTixServices/LastAsEvents", RequestNamespace="http://bridaTix.com/EltaTixServices/", ResponseNamespace="http://bridaTix.com/EltaTixServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public LogEvent[] LastAsEvents(int n) {
            object[] results = this.Invoke("LastAsEvents", new object[] {
                        n});
            return ((LogEvent[])(results[0]));
        }
        
        public System.IAsyncResult BeginLastAsEvents(int n, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("LastAsEvents", new object[] {
                        n}, callback, asyncState);
        }
        
        public LogEvent[] EndLastAsEvents(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((LogEvent[])(results[0]));
        }
        
        public void LastAsEventsAsync(int n) {
            this.LastAsEventsAsync(n, null);
        }
        
        public void LastAsEventsAsync(int n, object userState) {
            if ((this.LastAsEventsOperationCompleted == null)) {
                this.LastAsEventsOperationCompleted = new System.Threading.SendOrPostCallback(this.OnLastAsEventsOperationCompleted);
            }
            this.InvokeAsync("LastAsEvents", new object[] {
                        n}, this.LastAsEventsOperationCompleted, userState);
        }
        
        private void OnLastAsEventsOperationCompleted(object arg) {
            if ((this.LastAsEventsCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.LastAsEventsCompleted(this, new LastAsEventsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://bridaTix.com/EltaTixServices/GetEntry", RequestNamespace="http://bridaTix.com/EltaTixServices/", ResponseNamespace="http://bridaTix.com/EltaTixServices/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public LogEvent GetEntry(int n) {
            object[] results = this.Invoke("GetEntry", new object[] {
                        n});
            return ((LogEvent)(results[0]));
        }
        
        public System.IAsyncResult BeginGetEntry(int n, System.AsyncCallback callback, object asyncState) {
            return this.BeginInvoke("GetEntry", new object[] {
                        n}, callback, asyncState);
        }
        
        public LogEvent EndGetEntry(System.IAsyncResult asyncResult) {
            object[] results = this.EndInvoke(asyncResult);
            return ((LogEvent)(results[0]));
        }
        
        public void GetEntryAsync(int n) {
            this.GetEntryAsync(n, null);
        }
        
        public void GetEntryAsync(int n, object userState) {
            if ((this.GetEntryOperationCompleted == null)) {
                this.GetEntryOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetEntryOperationCompleted);
            }
            this.InvokeAsync("GetEntry", new object[] {
                        n}, this.GetEntryOperationCompleted, userState);
        }
        
        private void OnGetEntryOperationCompleted(object arg) {
            if ((this.GetEntryCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetEntryCompleted(this, new GetEntryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }

        public new void CancelAsync(object userState) {
            base.CancelAsync(userState);
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://bridaTix.com/EltaTixServices/")]
    public class LogEvent {
        
        private GalteTixType tField;
        
        private string sourceField;
        
        private string hostField;
        
        private string messageField;
        
        private string errorField;
        
        private string exField;
        
        private string exStackField;
        
        private string usernameField;
        
        private string sessionIdField;
        
        private int refField;
        
        private string atTimeField;
        
        private byte[] dumpField;

        public GalteTixType T {
            get {
                return this.tField;
            }
            set {
                this.tField = value;
            }
        }
        
        public string Source {
            get {
                return this.sourceField;
            }
            set {
                this.sourceField = value;
            }
        }
        
        public string Host {
            get {
                return this.hostField;
            }
            set {
                this.hostField = value;
            }
        }
        
        public string Message {
            get {
                return this.messageField;
            }
            set {
                this.messageField = value;
            }
        }
        
        public string Error {
            get {
                return this.errorField;
            }
            set {
                this.errorField = value;
            }
        }
        
        public string Ex {
            get {
                return this.exField;
            }
            set {
                this.exField = value;
            }
        }
        
        public string ExStack {
            get {
                return this.exStackField;
            }
            set {
                this.exStackField = value;
            }
        }
        
        public string Username {
            get {
                return this.usernameField;
            }
            set {
                this.usernameField = value;
            }
        }
        
        public string SessionId {
            get {
                return this.sessionIdField;
            }
            set {
                this.sessionIdField = value;
            }
        }
        
        public int Ref {
            get {
                return this.refField;
            }
            set {
                this.refField = value;
            }
        }
        
        public string AtTime {
            get {
                return this.atTimeField;
            }
            set {
                this.atTimeField = value;
            }
        }
        
        [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        public byte[] Dump {
            get {
                return this.dumpField;
            }
            set {
                this.dumpField = value;
            }
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://bridaTix.com/EltaTixServices/")]
    public enum GalteTixType {
        
        ALL,
        
        EVNT,
        
        EXCP,
        
        ERR,
        
        INFO,
        
        STAT,
        
        DBUG,
        
        STACK,
        
        MDX,
        
        MDXSchema,
        
        MDXSchemaHit,
        
        SchemaLookUp,
        
        NONE,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    public delegate void WhoAreYouCompletedEventHandler(object sender, WhoAreYouCompletedEventArgs e);

    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    public delegate void WhereAreYouCompletedEventHandler(object sender, WhereAreYouCompletedEventArgs e);

    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    public delegate void GetLoggingOptionsCompletedEventHandler(object sender, System.ComponentModel.AsyncCompletedEventArgs e);

    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    public delegate void WillLogCompletedEventHandler(object sender, WillLogCompletedEventArgs e);

    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    public delegate void SendToLogCompletedEventHandler(object sender, System.ComponentModel.AsyncCompletedEventArgs e);

    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    public delegate void EventToLogCompletedEventHandler(object sender, System.ComponentModel.AsyncCompletedEventArgs e);

    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    public delegate void ExceptionToLogCompletedEventHandler(object sender, System.ComponentModel.AsyncCompletedEventArgs e);
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    public delegate void LastAsEventsCompletedEventHandler(object sender, LastAsEventsCompletedEventArgs e);
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    public delegate void GetEntryCompletedEventHandler(object sender, GetEntryCompletedEventArgs e);

    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class WhoAreYouCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results;

        internal WhoAreYouCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class WhereAreYouCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results;

        internal WhereAreYouCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class WillLogCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results;

        internal WillLogCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class LastAsEventsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results;

        internal LastAsEventsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        public LogEvent[] Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((LogEvent[])(this.results[0]));
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public partial class GetEntryCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs {
        private object[] results;

        internal GetEntryCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        public LogEvent Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((LogEvent)(this.results[0]));
            }
        }
    }
}
