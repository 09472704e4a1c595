/*
 * Client-side SOAP proxy: each synchronous web method packs its arguments into an object array,
 * hands it with the operation name to the inherited Invoke, and casts the first element of the
 * returned array to its declared type. The SoapHeader attribute on all three methods names the
 * EHeaderValue member, so whatever that member holds goes out as a header with every call; EHeader
 * carries the user name and password fields for it. SelectHeader and Log declare no fields. The
 * delegates and the gxjms_85 event-argument class describe asynchronous completions, and they
 * share only the AsyncCompletedEventArgs base.
 */
namespace E筋模板.serv {
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    
    
    // The web methods 008 calls, their SOAP headers, the completion delegates and event arguments
    // (generated-proxy style; the service itself is not here, and the URL setting points at this
    // machine, where nothing answers).
    public partial class EJService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <remarks/>
        [SoapHeader("EHeaderValue")]
        [SoapDocumentMethod("http://tempuri.org/hqgxxx_85", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public string[] hqgxxx_85(string name) {
            // The array must list the values in the same order as the method's parameters, because
            // the protocol pairs them by position; here it holds just the single name value.
            object[] results = this.Invoke("hqgxxx_85", new object[] {
                        name});
            // A reply of any other shape throws InvalidCastException at this cast. A null first
            // element yields a null array rather than an exception.
            return ((string[])(results[0]));
        }
        
        /// <remarks/>
        [SoapHeader("EHeaderValue")]
        [SoapDocumentMethod("http://tempuri.org/hqmbxx", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public DataTable hqmbxx() {
            // The operation takes no parameters, so an empty array is passed, but the EHeaderValue
            // header still goes with the request.
            object[] results = this.Invoke("hqmbxx", new object[0]);
            // The DataTable comes back through XML deserialization, so callers get a fresh table
            // rather than one shared with other calls.
            return ((DataTable)(results[0]));
        }
        
        /// <remarks/>
        [SoapHeader("EHeaderValue")]
        [SoapDocumentMethod("http://tempuri.org/fwjl_85", RequestNamespace="http://tempuri.org/", ResponseNamespace="http://tempuri.org/", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=SoapParameterStyle.Wrapped)]
        public int[] fwjl_85(string name, string mac, string ip, string address, string version, int count) {
            // Six values in declaration order; count is boxed as an int, and reordering either
            // this list or the parameters changes which value the service receives in each slot.
            object[] results = this.Invoke("fwjl_85", new object[] {
                        name,
                        mac,
                        ip,
                        address,
                        version,
                        count});
            // Only the first element of the response array is used; any further elements are
            // ignored.
            return ((int[])(results[0]));
        }
    }
    
    /// <remarks/>
    [XmlType(Namespace="http://tempuri.org/")]
    [XmlRoot(Namespace="http://tempuri.org/", IsNullable=false)]
    public partial class EHeader : SoapHeader {
        
        /// <remarks/>
        public string UserName;
        
        /// <remarks/>
        public string PassWord;
    }
    
    /// <remarks/>
    [XmlType(Namespace="http://tempuri.org/")]
    [XmlRoot(Namespace="http://tempuri.org/", IsNullable=false)]
    public partial class SelectHeader : SoapHeader {
    }
    
    /// <remarks/>
    [XmlType(Namespace="http://tempuri.org/")]
    [XmlRoot(Namespace="http://tempuri.org/", IsNullable=false)]
    public partial class Log : SoapHeader {
    }
    
    /// <remarks/>
    public partial class gxjms_85CompletedEventArgs : AsyncCompletedEventArgs {
        
        /// <summary>
        /// Raw response array from the completed call, kept as given.
        /// </summary>
        private object[] results;
        
        /// <summary>
        /// The error, the cancellation flag and the caller's state token go to
        /// AsyncCompletedEventArgs. The constructor is internal, so only code in this assembly can
        /// build these arguments.
        /// </summary>
        internal gxjms_85CompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : 
                base(exception, cancelled, userState) {
            // The reference is stored, not copied, so later changes to the caller's array show
            // through here.
            this.results = results;
        }
    }
    
    /// <remarks/>
    public delegate void gxjms_85CompletedEventHandler(object sender, gxjms_85CompletedEventArgs e);
    
    /// <remarks/>
    public delegate void GetFloatCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void GetIntCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void cxjsgxsjCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void dqszztCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void dqztbjlxxCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void dqztbjlxx_1CompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void fhbdxCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void fhygsjCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void fwjlCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void fwjl_85CompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void fwjl_CompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void hqcxjgCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void hqgxsjCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void hqgxsj_szCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void hqgxxxCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void hqgxxx_85CompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void hqmbxxCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jmsxfCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jxh_cxxxCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jxh_czjlCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jxh_dlxxCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jxh_fzjgcjbCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jxh_jgjjtjCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jxh_scewmsjCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jxh_sclbsjCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jxh_scxxCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jxh_tjxxCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jxh_undoCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void jxh_xgxxCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void pldrCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void sjkbfCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void sjksjCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void sjxhyhxxCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
    
    /// <remarks/>
    public delegate void zxzsgCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
}
