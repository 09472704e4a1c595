namespace E筋模板.serv {
    using System.Diagnostics;
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="EJServiceSoap", Namespace="http://tempuri.org/")]
    public partial class EJService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private EHeader eHeaderValueField;
        
        private System.Threading.SendOrPostCallback nonQueryCallback;
        
        private System.Threading.SendOrPostCallback fhbdxOperationCompleted;
        
        private System.Threading.SendOrPostCallback queryScalarCallback;
        
        private System.Threading.SendOrPostCallback getIntCallback;
        
        private System.Threading.SendOrPostCallback getFloatCallback;
        
        private System.Threading.SendOrPostCallback pldrOperationCompleted;
        
        private System.Threading.SendOrPostCallback sjkbfOperationCompleted;
        
        private System.Threading.SendOrPostCallback hqgxxxOperationCompleted;
        
        private System.Threading.SendOrPostCallback fwjlCompletedCallback;
        
        private System.Threading.SendOrPostCallback fwjl_CompletedCallback;
        
        private System.Threading.SendOrPostCallback dqztbjlxxCompletedCallback;
        
        private System.Threading.SendOrPostCallback dqztbjlxx_1CompletedCallback;
        
        private System.Threading.SendOrPostCallback sjxhyhxxCompletedCallback;
        
        private System.Threading.SendOrPostCallback dqszztOperationCompleted;
        
        private System.Threading.SendOrPostCallback hqcxjgOperationCompleted;
        
        private System.Threading.SendOrPostCallback sjksjOperationCompleted;
        
        private System.Threading.SendOrPostCallback hqgxsjOperationCompleted;
        
        private System.Threading.SendOrPostCallback cxjsgxsjOperationCompleted;
        
        private System.Threading.SendOrPostCallback hqgxsjSzOperationCompleted;
        
        private System.Threading.SendOrPostCallback jmsxfOperationCompleted;

        private UpdateHeader updValueField;

        private System.Threading.SendOrPostCallback addCompleteCallback;
        
        private SelectHeader selValueField;
        
        private System.Threading.SendOrPostCallback deleteCompleteCallback;
        
        private System.Threading.SendOrPostCallback jxh_xgxxOperationCompleted;
        
        private System.Threading.SendOrPostCallback queryCompleteCallback;
        
        private System.Threading.SendOrPostCallback linkTablesCompleteCallback;
        
        private System.Threading.SendOrPostCallback logOperationCompleteCallback;
        
        private System.Threading.SendOrPostCallback undoCompleteCallback;
        
        private Log logValueField;
        
        private System.Threading.SendOrPostCallback jxh_dlxxOperationCompleted;
        
        private System.Threading.SendOrPostCallback jxh_sclbsjOperationCompleted;
        
        private System.Threading.SendOrPostCallback jxh_scewmsjOperationCompleted;
        
        private System.Threading.SendOrPostCallback jxh_jgjjtjOperationCompleted;
        
        private System.Threading.SendOrPostCallback hqmbxxOperationCompleted;
        
        private System.Threading.SendOrPostCallback fwjl_85OperationCompleted;
        
        private System.Threading.SendOrPostCallback hqgxxx_85OperationCompleted;
        
        private System.Threading.SendOrPostCallback gxjms_85OperationCompleted;

        private bool useDefaultCredentialsSetExplicitly;
        
        private zxzsgCompletedEventHandler nonQueryCompleted;
        
        private fhbdxCompletedEventHandler queryTableCompleted;
        
        private fhygsjCompletedEventHandler queryScalarCompleted;
        
        private GetIntCompletedEventHandler getIntCompleted;
        
        private GetFloatCompletedEventHandler getFloatCompleted;
        
        private pldrCompletedEventHandler GenericOperationCompleted;
        
        private sjxhyhxxCompletedEventHandler operationCompleted;
        
        private sjksjCompletedEventHandler databaseQueryHandlers;
        
        private hqgxsjCompletedEventHandler hqgxsjCompleted2;
        
        private cxjsgxsjCompletedEventHandler cxjsgxsjCompletedHandler;
        
        private hqgxsj_szCompletedEventHandler hqgxsjSzCompleted;
        
        private jmsxfCompletedEventHandler jmsxfCompleted2;
        
        private jxh_tjxxCompletedEventHandler addCompletedHandler;
        
        private jxh_scxxCompletedEventHandler deleteCompletedHandler;
        
        private jxh_xgxxCompletedEventHandler updateCompletedHandler;
        
        private jxh_cxxxCompletedEventHandler queryCompletedHandler;
        
        private jxh_fzjgcjbCompletedEventHandler linkTablesCompletedHandler;
        
        private jxh_czjlCompletedEventHandler logOperationCompletedHandler;
        
        private jxh_undoCompletedEventHandler undoCompletedHandler;
        
        private jxh_dlxxCompletedEventHandler jxh_dlxxCompletedHandler;
        
        private jxh_sclbsjCompletedEventHandler jxh_sclbsjCompletedHandler;
        
        private jxh_scewmsjCompletedEventHandler jxh_scewmsjCompletedHandler;
        
        private jxh_jgjjtjCompletedEventHandler jxh_jgjjtjCompletedHandler;
        
        private hqmbxxCompletedEventHandler hqmbxxCompletedHandler;
        
        private fwjl_85CompletedEventHandler fwjl_85CompletedHandler;
        
        private hqgxxx_85CompletedEventHandler procedure85Completed;
        
        private gxjms_85CompletedEventHandler batch85Completed;
        
        /// <remarks/>
        public EJService() {
            this.Url = global::E筋模板.Properties.Settings.Default.E筋模板_serv_EJService;
            if ((this.IsLocalFileSystemWebService(this.Url) == true)) {
                this.UseDefaultCredentials = true;
                this.useDefaultCredentialsSetExplicitly = false;
            }
            else {
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        /// <remarks/>
        public EHeader EHeaderValue {
            get {
                return this.eHeaderValueField;
            }
            set {
                this.eHeaderValueField = value;
            }
        }
        
        /// <remarks/>
        public UpdateHeader UpdValue {
            get {
                return this.updValueField;
            }
            set {
                this.updValueField = value;
            }
        }
        
        /// <remarks/>
        public SelectHeader SelValue {
            get {
                return this.selValueField;
            }
            set {
                this.selValueField = value;
            }
        }
        
        /// <remarks/>
        public Log LogValue {
            get {
                return this.logValueField;
            }
            set {
                this.logValueField = value;
            }
        }
        
        /// <remarks/>
        new public string Url {
            get {
                return base.Url;
            }
            set {
                if ((((this.IsLocalFileSystemWebService(base.Url) == true) 
                            && (this.useDefaultCredentialsSetExplicitly == false)) 
                            && (this.IsLocalFileSystemWebService(value) == false))) {
                    base.UseDefaultCredentials = false;
                }
                base.Url = value;
            }
        }
        
        /// <remarks/>
        new public bool UseDefaultCredentials {
            get {
                return base.UseDefaultCredentials;
            }
            set {
                base.UseDefaultCredentials = value;
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        /// <remarks/>
        public event zxzsgCompletedEventHandler zxzsgCompleted {
            add {
                zxzsgCompletedEventHandler current = this.nonQueryCompleted;
                zxzsgCompletedEventHandler previous;
                do {
                    previous = current;
                    zxzsgCompletedEventHandler combined = (zxzsgCompletedEventHandler)System.Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<zxzsgCompletedEventHandler>(ref this.nonQueryCompleted, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                zxzsgCompletedEventHandler current = this.nonQueryCompleted;
                zxzsgCompletedEventHandler previous;
                do {
                    previous = current;
                    zxzsgCompletedEventHandler reduced = (zxzsgCompletedEventHandler)System.Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<zxzsgCompletedEventHandler>(ref this.nonQueryCompleted, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event fhbdxCompletedEventHandler fhbdxCompleted {
            add {
                fhbdxCompletedEventHandler current = this.queryTableCompleted;
                fhbdxCompletedEventHandler previous;
                do {
                    previous = current;
                    fhbdxCompletedEventHandler combined = (fhbdxCompletedEventHandler)System.Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<fhbdxCompletedEventHandler>(ref this.queryTableCompleted, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                fhbdxCompletedEventHandler current = this.queryTableCompleted;
                fhbdxCompletedEventHandler previous;
                do {
                    previous = current;
                    fhbdxCompletedEventHandler reduced = (fhbdxCompletedEventHandler)System.Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<fhbdxCompletedEventHandler>(ref this.queryTableCompleted, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event fhygsjCompletedEventHandler fhygsjCompleted {
            add {
                fhygsjCompletedEventHandler current = this.queryScalarCompleted;
                fhygsjCompletedEventHandler previous;
                do {
                    previous = current;
                    fhygsjCompletedEventHandler combined = (fhygsjCompletedEventHandler)System.Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<fhygsjCompletedEventHandler>(ref this.queryScalarCompleted, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                fhygsjCompletedEventHandler current = this.queryScalarCompleted;
                fhygsjCompletedEventHandler previous;
                do {
                    previous = current;
                    fhygsjCompletedEventHandler reduced = (fhygsjCompletedEventHandler)System.Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<fhygsjCompletedEventHandler>(ref this.queryScalarCompleted, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event GetIntCompletedEventHandler GetIntCompleted {
            add {
                GetIntCompletedEventHandler current = this.getIntCompleted;
                GetIntCompletedEventHandler previous;
                do {
                    previous = current;
                    GetIntCompletedEventHandler combined = (GetIntCompletedEventHandler)System.Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<GetIntCompletedEventHandler>(ref this.getIntCompleted, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                GetIntCompletedEventHandler current = this.getIntCompleted;
                GetIntCompletedEventHandler previous;
                do {
                    previous = current;
                    GetIntCompletedEventHandler reduced = (GetIntCompletedEventHandler)System.Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<GetIntCompletedEventHandler>(ref this.getIntCompleted, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event GetFloatCompletedEventHandler GetFloatCompleted {
            add {
                GetFloatCompletedEventHandler current = this.getFloatCompleted;
                GetFloatCompletedEventHandler previous;
                do {
                    previous = current;
                    GetFloatCompletedEventHandler combined = (GetFloatCompletedEventHandler)System.Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<GetFloatCompletedEventHandler>(ref this.getFloatCompleted, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                GetFloatCompletedEventHandler current = this.getFloatCompleted;
                GetFloatCompletedEventHandler previous;
                do {
                    previous = current;
                    GetFloatCompletedEventHandler reduced = (GetFloatCompletedEventHandler)System.Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<GetFloatCompletedEventHandler>(ref this.getFloatCompleted, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event pldrCompletedEventHandler pldrCompleted {
            add {
                pldrCompletedEventHandler current = this.GenericOperationCompleted;
                pldrCompletedEventHandler previous;
                do {
                    previous = current;
                    pldrCompletedEventHandler combined = (pldrCompletedEventHandler)System.Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<pldrCompletedEventHandler>(ref this.GenericOperationCompleted, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                pldrCompletedEventHandler current = this.GenericOperationCompleted;
                pldrCompletedEventHandler previous;
                do {
                    previous = current;
                    pldrCompletedEventHandler reduced = (pldrCompletedEventHandler)System.Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<pldrCompletedEventHandler>(ref this.GenericOperationCompleted, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
    }
}
