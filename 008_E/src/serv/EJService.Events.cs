/*
 * Declares, on a partial SOAP HTTP client proxy class, the public completion events whose delegate
 * types come from the event handler names, so callers can attach handlers for each operation's
 * completed result.
 */
namespace E筋模板.serv {
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    
    
    public partial class EJService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        public event sjkbfCompletedEventHandler sjkbfCompleted;
        
        public event hqgxxxCompletedEventHandler hqgxxxCompleted;
        
        public event fwjlCompletedEventHandler fwjlCompleted;
        
        /// <summary>
        /// A separate event from fwjlCompleted, with its own delegate type, so a handler attached
        /// to one is not called through the other.
        /// </summary>
        public event fwjl_CompletedEventHandler fwjl_Completed;
        
        public event dqztbjlxxCompletedEventHandler dqztbjlxxCompleted;
        
        /// <summary>
        /// Likewise independent of dqztbjlxxCompleted.
        /// </summary>
        public event dqztbjlxx_1CompletedEventHandler dqztbjlxx_1Completed;
        
        public event sjxhyhxxCompletedEventHandler sjxhyhxxCompleted;
        
        public event dqszztCompletedEventHandler dqszztCompleted;
        
        public event hqcxjgCompletedEventHandler hqcxjgCompleted;
    }
}
