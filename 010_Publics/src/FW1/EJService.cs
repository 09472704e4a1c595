using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Windows.Forms;
using System.Xml.Serialization;
namespace Publics.FW1
{
    [DebuggerStepThrough()]
    [DesignerCategory("code")]
    [GeneratedCode("System.Web.Services", "4.7.3056.0")]
    [WebServiceBinding(Name = "EJServiceSoap", Namespace = "http://tempuri.org/")]
    public partial class EJService : SoapHttpClientProtocol
    {
        private EHeader eHeaderValueField;
        private SendOrPostCallback zxzsgOperationCompleted;
        private SendOrPostCallback fhbdxOperationCompleted;
        private SendOrPostCallback fhygsjOperationCompleted;
        private SendOrPostCallback GetIntOperationCompleted;
        private SendOrPostCallback GetFloatOperationCompleted;
        private SendOrPostCallback pldrOperationCompleted;
        private SendOrPostCallback sjkbfOperationCompleted;
        private SendOrPostCallback hqgxxxOperationCompleted;
        private SendOrPostCallback fwjlOperationCompleted;
        private SendOrPostCallback fwjl_OperationCompleted;
        private SendOrPostCallback dqztbjlxxOperationCompleted;
        private SendOrPostCallback dqztbjlxx_1OperationCompleted;
        private SendOrPostCallback sjxhyhxxOperationCompleted;
        private SendOrPostCallback dqszztOperationCompleted;
        private SendOrPostCallback hqcxjgOperationCompleted;
        private SendOrPostCallback sjksjOperationCompleted;
        private SendOrPostCallback hqgxsjOperationCompleted;
        private SendOrPostCallback cxjsgxsjOperationCompleted;
        private SendOrPostCallback hqgxsj_szOperationCompleted;
        private SendOrPostCallback hqgxsj_xbbOperationCompleted;
        private SendOrPostCallback hqgxsj_xxbbOperationCompleted;
        private SendOrPostCallback jcsfzbOperationCompleted;
        private SendOrPostCallback jmsxfOperationCompleted;
        private UpdateHeader updValueField;
        private SendOrPostCallback jxh_tjxxOperationCompleted;
        private SelectHeader selValueField;
        private SendOrPostCallback jxh_scxxOperationCompleted;
        private SendOrPostCallback jxh_xgxxOperationCompleted;
        private SendOrPostCallback jxh_cxxxOperationCompleted;
        private SendOrPostCallback jxh_fzjgcjbOperationCompleted;
        private SendOrPostCallback jxh_czjlOperationCompleted;
        private SendOrPostCallback jxh_undoOperationCompleted;
        private Log logValueField;
        private SendOrPostCallback jxh_dlxxOperationCompleted;
        private SendOrPostCallback jxh_sclbsjOperationCompleted;
        private SendOrPostCallback jxh_scewmsjOperationCompleted;
        private SendOrPostCallback jxh_jgjjtjOperationCompleted;
        private SendOrPostCallback hqmbxxOperationCompleted;
        private SendOrPostCallback fwjl_85OperationCompleted;
        private SendOrPostCallback hqgxxx_85OperationCompleted;
        private SendOrPostCallback gxjms_85OperationCompleted;
        private bool useDefaultCredentialsSetExplicitly;
        [MethodImpl(MethodImplOptions.NoInlining)]
        public EJService()
        {
            Url = global::Publics.Properties.Settings.Default.Publics_FW1_EJService;
            if (IsLocalFileSystemWebService(Url))
            {
                UseDefaultCredentials = true;
                useDefaultCredentialsSetExplicitly = false;
            }
            else
            {
                useDefaultCredentialsSetExplicitly = true;
            }
        }
        public EHeader EHeaderValue
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return eHeaderValueField;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                eHeaderValueField = value;
            }
        }
        public UpdateHeader UpdValue
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return updValueField;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                updValueField = value;
            }
        }
        public SelectHeader SelValue
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return selValueField;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                selValueField = value;
            }
        }
        public Log LogValue
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return logValueField;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                logValueField = value;
            }
        }
        public new string Url
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return base.Url;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                if (IsLocalFileSystemWebService(base.Url) && !useDefaultCredentialsSetExplicitly && !IsLocalFileSystemWebService(value))
                {
                    base.UseDefaultCredentials = false;
                }
                base.Url = value;
            }
        }
        public new bool UseDefaultCredentials
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return base.UseDefaultCredentials;
            }
            [MethodImpl(MethodImplOptions.NoInlining)]
            set
            {
                base.UseDefaultCredentials = value;
                useDefaultCredentialsSetExplicitly = true;
            }
        }

        public event zxzsgCompletedEventHandler zxzsgCompleted;

        public event fhbdxCompletedEventHandler fhbdxCompleted;

        public event fhygsjCompletedEventHandler fhygsjCompleted;

        public event GetIntCompletedEventHandler GetIntCompleted;

        public event GetFloatCompletedEventHandler GetFloatCompleted;

        public event pldrCompletedEventHandler pldrCompleted;
    }
}
