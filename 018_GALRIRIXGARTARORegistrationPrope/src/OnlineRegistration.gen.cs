/*
 * Defines a SOAP-over-HTTP client for a registration service, the settings class that supplies its
 * endpoint address, and the data types the service exchanges. The Registration constructor reads
 * its Url from Settings.Default. Each service operation has a blocking method that calls Invoke
 * and casts the first element of the returned array, and an Async pair that calls InvokeAsync with
 * a cached callback, which raises the matching Completed event with a typed event-args wrapper.
 * RegSrv inherits all of this and only changes how each outgoing request is built, forcing HTTP
 * 1.0. Warning 1591 (public members without XML doc comments) is silenced from here to the
 * matching restore.
 */
#pragma warning disable 1591

namespace GALRIRIX.GARTARO.Registration.Properties {
    
    
    /// <summary>
    ///   Represents the settings for the Registration.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "12.0.0.0")]
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        /// <summary>
        /// Created once when the type is initialized; Synchronized wraps the instance so reads and
        /// writes of settings from several threads are serialized.
        /// </summary>
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        /// <summary>
        /// Shared instance that the Registration constructor reads the endpoint address from; there
        /// is no other way to obtain settings in this code.
        /// </summary>
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }

        /// <summary>
        /// Application-scoped, so the property has no setter and the value is read-only at run
        /// time; it comes from the application configuration, and the DefaultSettingValue applies
        /// only when the configuration has no entry.
        /// </summary>
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.SpecialSettingAttribute(global::System.Configuration.SpecialSetting.WebServiceUrl)]
        [global::System.Configuration.DefaultSettingValueAttribute("http://regsrv.example/regservice2/index.asmx")]
        public string GARTARO_Registration_EvvotoServerRegservice2API_Registration {
            get {
                // Looks the value up by name through the ApplicationSettingsBase indexer; the
                // string must match the property name exactly, or the lookup throws
                // SettingsPropertyNotFoundException.
                return ((string)(this["GARTARO_Registration_EvvotoServerRegservice2API_Registration"]));
            }
        }
    }
}

namespace GALRIRIX.GARTARO.Registration.EvvotoServerRegservice2API {


    

    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230")]
    [global::System.SerializableAttribute()]
    [global::System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum RegStatus {
        
        /// <remarks/>
        ERROR,
        
        /// <remarks/>
        OK,
    }

    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    [global::System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class RegAnswer {
        
        /// <summary>
        /// If the response XML omits the Status element, the field keeps its default value 0, which
        /// is ERROR, the first member of RegStatus; a missing status therefore reads as a failure,
        /// not as OK.
        /// </summary>
        private RegStatus statusField;
        
        /// <summary>
        /// Key and Message stay null when their elements are absent from the response, so callers
        /// must null-check them even when Status is OK.
        /// </summary>
        private string keyField;
        
        private string messageField;

        /// <remarks/>
        public RegStatus Status {
            get {
                return this.statusField;
            }
            set {
                this.statusField = value;
            }
        }

        /// <remarks/>
        public string Key {
            get {
                return this.keyField;
            }
            set {
                this.keyField = value;
            }
        }

        /// <remarks/>
        public string Message {
            get {
                return this.messageField;
            }
            set {
                this.messageField = value;
            }
        }
    }

    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    [global::System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class SupportKey {
        
        /// <summary>
        /// Holds the FIO element of one item in the GetSupportKeys response array; paired with
        /// keyField below.
        /// </summary>
        private string fIOField;
        
        private string keyField;

        /// <remarks/>
        public string FIO {
            get {
                return this.fIOField;
            }
            set {
                this.fIOField = value;
            }
        }

        /// <remarks/>
        public string Key {
            get {
                return this.keyField;
            }
            set {
                this.keyField = value;
            }
        }
    }
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    public delegate void GetGARTARORegKeyCompletedEventHandler(object sender, GetGARTARORegKeyCompletedEventArgs e);
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    public class GetGARTARORegKeyCompletedEventArgs : global::System.ComponentModel.AsyncCompletedEventArgs {
        
        /// <summary>
        /// The Results array copied from InvokeCompletedEventArgs; element 0 holds the deserialized
        /// return value of the operation, and it may be null when the call failed or was cancelled.
        /// </summary>
        private object[] results;
        
        /// <summary>
        /// Internal, so only the client's completion handler creates these; it forwards error,
        /// cancellation and user state to AsyncCompletedEventArgs.
        /// </summary>
        internal GetGARTARORegKeyCompletedEventArgs(object[] results, global::System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public RegAnswer Result {
            get {
                // Throws InvalidOperationException if the call was cancelled, or
                // TargetInvocationException wrapping Error if it failed, so reading Result on a
                // failed call never reaches the cast below; handlers should check Error and
                // Cancelled first.
                this.RaiseExceptionIfNecessary();
                // Safe to index only because the line above has already thrown for the failed and
                // cancelled cases.
                return ((RegAnswer)(this.results[0]));
            }
        }
    }
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    public delegate void GetAccountDOCCompletedEventHandler(object sender, GetAccountDOCCompletedEventArgs e);
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    public class GetAccountDOCCompletedEventArgs : global::System.ComponentModel.AsyncCompletedEventArgs {
        
        /// <summary>
        /// Same role as in GetGARTARORegKeyCompletedEventArgs: element 0 is the byte array of the
        /// returned document.
        /// </summary>
        private object[] results;
        
        internal GetAccountDOCCompletedEventArgs(object[] results, global::System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public byte[] Result {
            get {
                // As in the other event-args classes, this rethrows a stored error or cancellation
                // before the array is read.
                this.RaiseExceptionIfNecessary();
                return ((byte[])(this.results[0]));
            }
        }
    }
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    public delegate void GetReceiptDOCCompletedEventHandler(object sender, GetReceiptDOCCompletedEventArgs e);
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    public class GetReceiptDOCCompletedEventArgs : global::System.ComponentModel.AsyncCompletedEventArgs {
        
        /// <summary>
        /// Element 0 holds the bytes returned by GetReceiptDOC.
        /// </summary>
        private object[] results;
        
        internal GetReceiptDOCCompletedEventArgs(object[] results, global::System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public byte[] Result {
            get {
                // Rethrows first, so a failed download surfaces as an exception here, not as a
                // null array.
                this.RaiseExceptionIfNecessary();
                return ((byte[])(this.results[0]));
            }
        }
    }
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    public delegate void GetUkrAccountDOCCompletedEventHandler(object sender, GetUkrAccountDOCCompletedEventArgs e);
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    public class GetUkrAccountDOCCompletedEventArgs : global::System.ComponentModel.AsyncCompletedEventArgs {
        
        /// <summary>
        /// Element 0 holds the bytes returned by GetUkrAccountDOC.
        /// </summary>
        private object[] results;
        
        internal GetUkrAccountDOCCompletedEventArgs(object[] results, global::System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public byte[] Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((byte[])(this.results[0]));
            }
        }
    }
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    public delegate void GetUkrReceiptDOCCompletedEventHandler(object sender, GetUkrReceiptDOCCompletedEventArgs e);
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    public class GetUkrReceiptDOCCompletedEventArgs : global::System.ComponentModel.AsyncCompletedEventArgs {
        
        /// <summary>
        /// Element 0 holds the bytes returned by GetUkrReceiptDOC.
        /// </summary>
        private object[] results;
        
        internal GetUkrReceiptDOCCompletedEventArgs(object[] results, global::System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public byte[] Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((byte[])(this.results[0]));
            }
        }
    }
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    public delegate void GetSupportKeysCompletedEventHandler(object sender, GetSupportKeysCompletedEventArgs e);
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    public class GetSupportKeysCompletedEventArgs : global::System.ComponentModel.AsyncCompletedEventArgs {
        
        /// <summary>
        /// Element 0 holds the SupportKey array returned by GetSupportKeys.
        /// </summary>
        private object[] results;
        
        internal GetSupportKeysCompletedEventArgs(object[] results, global::System.Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            this.results = results;
        }
        
        /// <remarks/>
        public SupportKey[] Result {
            get {
                this.RaiseExceptionIfNecessary();
                // After the error check, this cast returns the array as deserialized; it can still
                // be null or empty if the service sent no items.
                return ((SupportKey[])(this.results[0]));
            }
        }
    }
    
    /// <remarks/>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.33440")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.ComponentModel.DesignerCategoryAttribute("code")]
    [global::System.Web.Services.WebServiceBindingAttribute(Name="RegistrationSoap", Namespace="http://tempuri.org/")]
    public class Registration : global::System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// One completion callback per operation, each null until the first Async call of that
        /// operation creates it; after that it is reused for every later call.
        /// </summary>
        private global::System.Threading.SendOrPostCallback GetGARTARORegKeyOperationCompleted;

        private global::System.Threading.SendOrPostCallback GetAccountDOCOperationCompleted;
        
        private global::System.Threading.SendOrPostCallback GetReceiptDOCOperationCompleted;
        
        private global::System.Threading.SendOrPostCallback GetUkrAccountDOCOperationCompleted;
        
        private global::System.Threading.SendOrPostCallback GetUkrReceiptDOCOperationCompleted;
        
        private global::System.Threading.SendOrPostCallback GetSupportKeysOperationCompleted;
        
        /// <summary>
        /// Records whether UseDefaultCredentials was decided by a caller (true) or only set
        /// implicitly by the constructor for a local address (false); the Url setter reads it to
        /// decide whether it may switch credentials off again.
        /// </summary>
        private bool useDefaultCredentialsSetExplicitly;
        
        /// <remarks/>
        public Registration() {
            // Goes through the Url setter below; at this point base.Url is still null, so
            // IsLocalFileSystemWebService(base.Url) is false and the setter changes no
            // credentials.
            this.Url = global::GALRIRIX.GARTARO.Registration.Properties.Settings.Default.GARTARO_Registration_EvvotoServerRegservice2API_Registration;
            // A local address is localhost on a port of 1024 or higher; only then does the client
            // send the current Windows credentials by default.
            if ((this.IsLocalFileSystemWebService(this.Url) == true)) {
                // This goes through the overriding setter, which marks the flag true, so the next
                // line must come after it to put the flag back to false and record the choice as
                // implicit.
                this.UseDefaultCredentials = true;
                this.useDefaultCredentialsSetExplicitly = false;
            }
            else {
                // For a non-local address the flag is set true, which stops any later Url change
                // from touching UseDefaultCredentials.
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }

        /// <summary>
        /// Hides base.Url with new rather than overriding it, so the credential logic runs only
        /// when Url is set through a Registration or RegSrv reference, not through a
        /// SoapHttpClientProtocol reference.
        /// </summary>
        public new string Url {
            get {
                return base.Url;
            }
            set {
                // All three conditions must hold: the old address is local, credentials were
                // turned on only implicitly, and the new address is not local. For example,
                // changing from localhost:8080 to a remote host turns default credentials off, but
                // changing from localhost:8080 to localhost:9090 leaves them on.
                if ((((this.IsLocalFileSystemWebService(base.Url) == true) 
                            && (this.useDefaultCredentialsSetExplicitly == false)) 
                            && (this.IsLocalFileSystemWebService(value) == false))) {
                    // Writes base.UseDefaultCredentials directly so the flag stays false; going
                    // through this class's setter would mark the choice as explicit.
                    base.UseDefaultCredentials = false;
                }
                base.Url = value;
            }
        }
        
        /// <summary>
        /// Hides the base property so that any assignment by a caller is remembered as explicit.
        /// </summary>
        public new bool UseDefaultCredentials {
            get {
                return base.UseDefaultCredentials;
            }
            set {
                base.UseDefaultCredentials = value;
                // Once this is true, Url changes no longer reset credentials, even when moving
                // from a local to a remote address.
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        /// <remarks/>
        public event GetGARTARORegKeyCompletedEventHandler GetGARTARORegKeyCompleted;

        /// <remarks/>
        public event GetAccountDOCCompletedEventHandler GetAccountDOCCompleted;
        
        /// <remarks/>
        public event GetReceiptDOCCompletedEventHandler GetReceiptDOCCompleted;
        
        /// <remarks/>
        public event GetUkrAccountDOCCompletedEventHandler GetUkrAccountDOCCompleted;
        
        /// <remarks/>
        public event GetUkrReceiptDOCCompletedEventHandler GetUkrReceiptDOCCompleted;
        
        /// <remarks/>
        public event GetSupportKeysCompletedEventHandler GetSupportKeysCompleted;
        
        /// <remarks/>
        [global::System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetGARTARORegKey", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=global::System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=global::System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public RegAnswer GetGARTARORegKey(string ContractNumber, string RequestText, string Login, string Password) {
            // Invoke finds the SoapDocumentMethod attribute of the method with this name,
            // serializes the array as the wrapped request in the order given, sends it
            // synchronously, and throws SoapException on a service fault; the parameter order must
            // match the method signature.
            object[] results = this.Invoke("GetGARTARORegKey", new object[] {
                        ContractNumber,
                        RequestText,
                        Login,
                        Password});
            // Element 0 is the deserialized RegAnswer; a successful call can still carry Status
            // ERROR, so callers must check Status rather than rely on the absence of an exception.
            return ((RegAnswer)(results[0]));
        }
        
        /// <remarks/>
        public void GetGARTARORegKeyAsync(string ContractNumber, string RequestText, string Login, string Password) {
            // Passes a null userState; the result then arrives only through the
            // GetGARTARORegKeyCompleted event.
            this.GetGARTARORegKeyAsync(ContractNumber, RequestText, Login, Password, null);
        }
        
        /// <remarks/>
        public void GetGARTARORegKeyAsync(string ContractNumber, string RequestText, string Login, string Password, object userState) {
            // Creates the callback lazily so the delegate is allocated once per client, not once
            // per call.
            if ((this.GetGARTARORegKeyOperationCompleted == null)) {
                this.GetGARTARORegKeyOperationCompleted = new global::System.Threading.SendOrPostCallback(this.OnGetGARTARORegKeyOperationCompleted);
            }
            // Returns at once; the base class later runs the cached callback with an
            // InvokeCompletedEventArgs, and userState comes back unchanged in the event and is the
            // key that CancelAsync uses.
            this.InvokeAsync("GetGARTARORegKey", new object[] {
                        ContractNumber,
                        RequestText,
                        Login,
                        Password}, this.GetGARTARORegKeyOperationCompleted, userState);
        }
        
        /// <summary>
        /// Runs on completion of the async call; when no handler is subscribed, the result,
        /// including any error, is dropped without notice.
        /// </summary>
        private void OnGetGARTARORegKeyOperationCompleted(object arg) {
            if ((this.GetGARTARORegKeyCompleted != null)) {
                // The base class always passes InvokeCompletedEventArgs to this callback, so the
                // cast holds; its Results, Error, Cancelled and UserState are copied into the
                // typed wrapper.
                global::System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((global::System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetGARTARORegKeyCompleted(this, new GetGARTARORegKeyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [global::System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetAccountDOC", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=global::System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=global::System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: global::System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        public byte[] GetAccountDOC(string ContractNumber, string RequestNumber) {
            // Two string arguments go into the wrapped request; the response element is
            // base64Binary and arrives as a byte array.
            object[] results = this.Invoke("GetAccountDOC", new object[] {
                        ContractNumber,
                        RequestNumber});
            // Returns the decoded document bytes; the service may send an empty or absent element,
            // which reaches the caller as an empty array or null.
            return ((byte[])(results[0]));
        }
        
        /// <remarks/>
        public void GetAccountDOCAsync(string ContractNumber, string RequestNumber) {
            // Shorthand for the overload below with a null userState.
            this.GetAccountDOCAsync(ContractNumber, RequestNumber, null);
        }
        
        /// <remarks/>
        public void GetAccountDOCAsync(string ContractNumber, string RequestNumber, object userState) {
            // Same lazy callback creation as for GetGARTARORegKey, kept per operation so
            // completions are routed to the matching event.
            if ((this.GetAccountDOCOperationCompleted == null)) {
                this.GetAccountDOCOperationCompleted = new global::System.Threading.SendOrPostCallback(this.OnGetAccountDOCOperationCompleted);
            }
            this.InvokeAsync("GetAccountDOC", new object[] {
                        ContractNumber,
                        RequestNumber}, this.GetAccountDOCOperationCompleted, userState);
        }
        
        /// <summary>
        /// Does nothing when GetAccountDOCCompleted has no subscribers.
        /// </summary>
        private void OnGetAccountDOCOperationCompleted(object arg) {
            if ((this.GetAccountDOCCompleted != null)) {
                global::System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((global::System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetAccountDOCCompleted(this, new GetAccountDOCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [global::System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetReceiptDOC", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=global::System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=global::System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: global::System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        public byte[] GetReceiptDOC(string ContractNumber, string RequestNumber) {
            // Same request shape as GetAccountDOC, with the same two arguments in the same order;
            // only the SOAP action differs.
            object[] results = this.Invoke("GetReceiptDOC", new object[] {
                        ContractNumber,
                        RequestNumber});
            return ((byte[])(results[0]));
        }
        
        /// <remarks/>
        public void GetReceiptDOCAsync(string ContractNumber, string RequestNumber) {
            // Forwards with a null userState.
            this.GetReceiptDOCAsync(ContractNumber, RequestNumber, null);
        }
        
        /// <remarks/>
        public void GetReceiptDOCAsync(string ContractNumber, string RequestNumber, object userState) {
            // Lazily creates the callback used by every later GetReceiptDOCAsync call on this
            // client.
            if ((this.GetReceiptDOCOperationCompleted == null)) {
                this.GetReceiptDOCOperationCompleted = new global::System.Threading.SendOrPostCallback(this.OnGetReceiptDOCOperationCompleted);
            }
            this.InvokeAsync("GetReceiptDOC", new object[] {
                        ContractNumber,
                        RequestNumber}, this.GetReceiptDOCOperationCompleted, userState);
        }
        
        /// <summary>
        /// Wraps the base completion arguments into GetReceiptDOCCompletedEventArgs and raises the
        /// event, if it has subscribers.
        /// </summary>
        private void OnGetReceiptDOCOperationCompleted(object arg) {
            if ((this.GetReceiptDOCCompleted != null)) {
                global::System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((global::System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetReceiptDOCCompleted(this, new GetReceiptDOCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [global::System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetUkrAccountDOC", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=global::System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=global::System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: global::System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        public byte[] GetUkrAccountDOC(string ContractNumber, string RequestNumber) {
            // Same two-argument request shape as GetAccountDOC, sent under the GetUkrAccountDOC
            // action; the base64Binary response is decoded to bytes.
            object[] results = this.Invoke("GetUkrAccountDOC", new object[] {
                        ContractNumber,
                        RequestNumber});
            return ((byte[])(results[0]));
        }
        
        /// <remarks/>
        public void GetUkrAccountDOCAsync(string ContractNumber, string RequestNumber) {
            // Forwards with a null userState.
            this.GetUkrAccountDOCAsync(ContractNumber, RequestNumber, null);
        }
        
        /// <remarks/>
        public void GetUkrAccountDOCAsync(string ContractNumber, string RequestNumber, object userState) {
            // Lazily creates the callback for this operation.
            if ((this.GetUkrAccountDOCOperationCompleted == null)) {
                this.GetUkrAccountDOCOperationCompleted = new global::System.Threading.SendOrPostCallback(this.OnGetUkrAccountDOCOperationCompleted);
            }
            this.InvokeAsync("GetUkrAccountDOC", new object[] {
                        ContractNumber,
                        RequestNumber}, this.GetUkrAccountDOCOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetUkrAccountDOCCompleted only when it has subscribers.
        /// </summary>
        private void OnGetUkrAccountDOCOperationCompleted(object arg) {
            if ((this.GetUkrAccountDOCCompleted != null)) {
                global::System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((global::System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetUkrAccountDOCCompleted(this, new GetUkrAccountDOCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [global::System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetUkrReceiptDOC", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=global::System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=global::System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: global::System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")]
        public byte[] GetUkrReceiptDOC(string ContractNumber, string RequestNumber) {
            // Same two-argument request shape, sent under the GetUkrReceiptDOC action.
            object[] results = this.Invoke("GetUkrReceiptDOC", new object[] {
                        ContractNumber,
                        RequestNumber});
            return ((byte[])(results[0]));
        }
        
        /// <remarks/>
        public void GetUkrReceiptDOCAsync(string ContractNumber, string RequestNumber) {
            // Forwards with a null userState.
            this.GetUkrReceiptDOCAsync(ContractNumber, RequestNumber, null);
        }
        
        /// <remarks/>
        public void GetUkrReceiptDOCAsync(string ContractNumber, string RequestNumber, object userState) {
            // Lazily creates the callback for this operation.
            if ((this.GetUkrReceiptDOCOperationCompleted == null)) {
                this.GetUkrReceiptDOCOperationCompleted = new global::System.Threading.SendOrPostCallback(this.OnGetUkrReceiptDOCOperationCompleted);
            }
            this.InvokeAsync("GetUkrReceiptDOC", new object[] {
                        ContractNumber,
                        RequestNumber}, this.GetUkrReceiptDOCOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetUkrReceiptDOCCompleted only when it has subscribers.
        /// </summary>
        private void OnGetUkrReceiptDOCOperationCompleted(object arg) {
            if ((this.GetUkrReceiptDOCCompleted != null)) {
                global::System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((global::System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetUkrReceiptDOCCompleted(this, new GetUkrReceiptDOCCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        [global::System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetSupportKeys", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=global::System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=global::System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: global::System.Xml.Serialization.XmlArrayItemAttribute(IsNullable=false)]
        public SupportKey[] GetSupportKeys(string ContractNumber, string Login, string Password) {
            // Sends the contract number and login details; the response is an array of SupportKey
            // elements, and IsNullable=false on the array items means no item is written as an
            // explicit nil element.
            object[] results = this.Invoke("GetSupportKeys", new object[] {
                        ContractNumber,
                        Login,
                        Password});
            // The cast yields the array as deserialized; it can be empty when the service lists no
            // keys.
            return ((SupportKey[])(results[0]));
        }
        
        /// <remarks/>
        public void GetSupportKeysAsync(string ContractNumber, string Login, string Password) {
            // Forwards with a null userState.
            this.GetSupportKeysAsync(ContractNumber, Login, Password, null);
        }
        
        /// <remarks/>
        public void GetSupportKeysAsync(string ContractNumber, string Login, string Password, object userState) {
            // Lazily creates the callback for this operation.
            if ((this.GetSupportKeysOperationCompleted == null)) {
                this.GetSupportKeysOperationCompleted = new global::System.Threading.SendOrPostCallback(this.OnGetSupportKeysOperationCompleted);
            }
            this.InvokeAsync("GetSupportKeys", new object[] {
                        ContractNumber,
                        Login,
                        Password}, this.GetSupportKeysOperationCompleted, userState);
        }
        
        /// <summary>
        /// Raises GetSupportKeysCompleted only when it has subscribers.
        /// </summary>
        private void OnGetSupportKeysOperationCompleted(object arg) {
            if ((this.GetSupportKeysCompleted != null)) {
                global::System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((global::System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetSupportKeysCompleted(this, new GetSupportKeysCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <remarks/>
        public new void CancelAsync(object userState) {
            // Cancels the pending async call started with the same userState; its Completed event
            // then reports Cancelled true, and reading Result there throws.
            base.CancelAsync(userState);
        }
        
        /// <summary>
        /// Returns false for null or empty input, so the constructor's first pass through the Url
        /// setter is harmless. Otherwise it parses the address and requires a port of 1024 or
        /// higher and a host equal to "localHost" in any letter case.
        /// </summary>
        private bool IsLocalFileSystemWebService(string url) {
            if (((url == null) 
                        || (url == string.Empty))) {
                return false;
            }
            // The Uri constructor throws UriFormatException for a relative or malformed address,
            // so a bad configured URL makes the Registration constructor itself fail.
            System.Uri wsUri = new System.Uri(url);
            if (((wsUri.Port >= 1024) 
                        && (string.Compare(wsUri.Host, "localHost", global::System.StringComparison.OrdinalIgnoreCase) == 0))) {
                return true;
            }
            return false;
        }
    }
}

#pragma warning restore 1591

namespace GALRIRIX.GARTARO.Registration {
    
    
    // Разрешить внешним сервисам работать в режиме HTTP 1.0
    // http://msdn.microsoft.com/ru-ru/library/astzh9b0(v=vs.110).aspx
    public class RegSrv : global::GALRIRIX.GARTARO.Registration.EvvotoServerRegservice2API.Registration {
        
        /// <summary>
        /// Every request the client sends, synchronous or async, is built through GetWebRequest, so
        /// this override covers every operation. The cast assumes an http or https address; any
        /// other scheme would make the base return a different WebRequest type and the cast would
        /// throw.
        /// </summary>
        protected override System.Net.WebRequest GetWebRequest(System.Uri uri) {
            System.Net.HttpWebRequest webRequest =
                ((System.Net.HttpWebRequest)(base.GetWebRequest(uri)));
            // Sends each request as HTTP/1.0 instead of the default 1.1, for services that only
            // accept 1.0 requests.
            webRequest.ProtocolVersion = System.Net.HttpVersion.Version10;
            return webRequest;
        }
    }
}
