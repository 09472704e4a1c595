/*
 * Client-side SOAP calls on EJService. Each public call method packs its arguments into an object
 * array in declared order. It sends them through Invoke with the document-literal wrapped binding
 * and the EHeaderValue header, then casts element 0 of the reply to its return type. The file also
 * declares four empty SoapHeader subclasses, which differ only in XML namespace and element
 * naming, and six completion delegate types with the same (sender, AsyncCompletedEventArgs)
 * signature. IsLocalFileSystemWebService checks a URL string on its own and touches no shared
 * state.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Web.Services.Protocols;
using System.Xml.Serialization;

namespace Publics.FW1
{
    public partial class EJService
    {
        /// <remarks/>
        [SoapHeader("EHeaderValue")]
        [SoapDocumentMethod("http://tempuri.org/jmsxf", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int jmsxf(string sh)
        {
            object[] results = this.Invoke("jmsxf", new object[] { sh });
            // The cast unboxes results[0]. A first element that is not an int throws
            // InvalidCastException, and a null one throws NullReferenceException.
            return ((int)(results[0]));
        }

        /// <remarks/>
        [SoapHeader("EHeaderValue")]
        [SoapDocumentMethod("http://tempuri.org/sjksj", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [MethodImpl(MethodImplOptions.NoInlining)]
        public DateTime sjksj()
        {
            // An empty array stands for a call with no parameters.
            object[] results = this.Invoke("sjksj", new object[0]);
            return ((DateTime)(results[0]));
        }

        /// <remarks/>
        [SoapHeader("EHeaderValue")]
        [SoapDocumentMethod("http://tempuri.org/fwjl", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int fwjl(string key, string mac, string ip, string address, string version)
        {
            // Invoke pairs these values with the method's parameters by position, so changing the
            // array order would send each value under the wrong parameter.
            object[] results = this.Invoke("fwjl", new object[] { key, mac, ip, address, version });
            return ((int)(results[0]));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool IsLocalFileSystemWebService(string url)
        {
            // Null and empty URLs are turned away before System.Uri is built, because its
            // constructor throws on both.
            if (((url == null)
                        || (url == string.Empty)))
            {
                return false;
            }
            // A non-empty relative or malformed URL still throws UriFormatException here.
            System.Uri wsUri = new System.Uri(url);
            if (((wsUri.Port >= 1024)
                        && (string.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) == 0)))
            {
                return true;
            }
            return false;
        }
    }

    /// <remarks/>
    [XmlType(Namespace = "http://tempuri.org/")]
    [XmlRoot(Namespace = "http://tempuri.org/", IsNullable = false)]
    public partial class EHeader : SoapHeader
    {
    }

    /// <remarks/>
    [XmlType(Namespace = "http://tempuri.org/")]
    [XmlRoot(Namespace = "http://tempuri.org/", IsNullable = false)]
    public partial class SelectHeader : SoapHeader
    {
    }

    /// <remarks/>
    [XmlType(TypeName = "Upd", Namespace = "http://tempuri.org/")]
    [XmlRoot(ElementName = "Upd", Namespace = "http://tempuri.org/", IsNullable = false)]
    public partial class UpdateHeader : SoapHeader
    {
    }

    /// <remarks/>
    [XmlType(Namespace = "http://tempuri.org/")]
    [XmlRoot(Namespace = "http://tempuri.org/", IsNullable = false)]
    public partial class Log : SoapHeader
    {
    }

    public delegate void zxzsgCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

    public delegate void fhbdxCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

    public delegate void fhygsjCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

    public delegate void GetIntCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

    public delegate void GetFloatCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

    public delegate void pldrCompletedEventHandler(object sender, AsyncCompletedEventArgs e);
}
