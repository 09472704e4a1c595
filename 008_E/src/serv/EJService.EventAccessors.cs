/*
 * Gives the EJService SOAP client proxy nine completion events, each with explicit add and remove
 * accessors that keep its subscribers in a delegate field of the class. Subscribing folds a
 * handler into that field's invocation list, and unsubscribing takes it back out. When no one is
 * listening, the field holds null. Any code that reads the field reaches every current subscriber
 * at that moment.
 */
namespace E筋模板.serv {
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    public partial class EJService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <summary>
        /// Subscribers to jxh_fzjgcjbCompleted are stored in linkTablesCompletedHandler, not in a
        /// field named after the event, so they are reached through whatever invokes that field.
        /// </summary>
        public event jxh_fzjgcjbCompletedEventHandler jxh_fzjgcjbCompleted {
            add {
                // Delegate.Combine with a null field simply returns the new handler. Adding the
                // same handler twice puts it in the list twice, so it then runs twice per
                // invocation.
                this.linkTablesCompletedHandler = ((jxh_fzjgcjbCompletedEventHandler)(System.Delegate.Combine(this.linkTablesCompletedHandler, value)));
            }
            remove {
                // Delegate.Remove drops the last matching occurrence only. A handler that was
                // never added leaves the list unchanged. Removing the only handler sets the field
                // back to null.
                this.linkTablesCompletedHandler = ((jxh_fzjgcjbCompletedEventHandler)(System.Delegate.Remove(this.linkTablesCompletedHandler, value)));
            }
        }
        
        /// <summary>
        /// Handlers for jxh_czjlCompleted go into logOperationCompletedHandler.
        /// </summary>
        public event jxh_czjlCompletedEventHandler jxh_czjlCompleted {
            add {
                this.logOperationCompletedHandler = ((jxh_czjlCompletedEventHandler)(System.Delegate.Combine(this.logOperationCompletedHandler, value)));
            }
            remove {
                this.logOperationCompletedHandler = ((jxh_czjlCompletedEventHandler)(System.Delegate.Remove(this.logOperationCompletedHandler, value)));
            }
        }
        
        /// <summary>
        /// Handlers for jxh_undoCompleted go into undoCompletedHandler.
        /// </summary>
        public event jxh_undoCompletedEventHandler jxh_undoCompleted {
            add {
                this.undoCompletedHandler = ((jxh_undoCompletedEventHandler)(System.Delegate.Combine(this.undoCompletedHandler, value)));
            }
            remove {
                this.undoCompletedHandler = ((jxh_undoCompletedEventHandler)(System.Delegate.Remove(this.undoCompletedHandler, value)));
            }
        }
        
        /// <summary>
        /// From this event on, each backing field is the event name followed by Handler.
        /// </summary>
        public event jxh_dlxxCompletedEventHandler jxh_dlxxCompleted {
            add {
                this.jxh_dlxxCompletedHandler = ((jxh_dlxxCompletedEventHandler)(System.Delegate.Combine(this.jxh_dlxxCompletedHandler, value)));
            }
            remove {
                this.jxh_dlxxCompletedHandler = ((jxh_dlxxCompletedEventHandler)(System.Delegate.Remove(this.jxh_dlxxCompletedHandler, value)));
            }
        }
        
        public event jxh_sclbsjCompletedEventHandler jxh_sclbsjCompleted {
            add {
                this.jxh_sclbsjCompletedHandler = ((jxh_sclbsjCompletedEventHandler)(System.Delegate.Combine(this.jxh_sclbsjCompletedHandler, value)));
            }
            remove {
                this.jxh_sclbsjCompletedHandler = ((jxh_sclbsjCompletedEventHandler)(System.Delegate.Remove(this.jxh_sclbsjCompletedHandler, value)));
            }
        }
        
        public event jxh_scewmsjCompletedEventHandler jxh_scewmsjCompleted {
            add {
                this.jxh_scewmsjCompletedHandler = ((jxh_scewmsjCompletedEventHandler)(System.Delegate.Combine(this.jxh_scewmsjCompletedHandler, value)));
            }
            remove {
                this.jxh_scewmsjCompletedHandler = ((jxh_scewmsjCompletedEventHandler)(System.Delegate.Remove(this.jxh_scewmsjCompletedHandler, value)));
            }
        }
        
        public event jxh_jgjjtjCompletedEventHandler jxh_jgjjtjCompleted {
            add {
                this.jxh_jgjjtjCompletedHandler = ((jxh_jgjjtjCompletedEventHandler)(System.Delegate.Combine(this.jxh_jgjjtjCompletedHandler, value)));
            }
            remove {
                this.jxh_jgjjtjCompletedHandler = ((jxh_jgjjtjCompletedEventHandler)(System.Delegate.Remove(this.jxh_jgjjtjCompletedHandler, value)));
            }
        }
        
        public event hqmbxxCompletedEventHandler hqmbxxCompleted {
            add {
                this.hqmbxxCompletedHandler = ((hqmbxxCompletedEventHandler)(System.Delegate.Combine(this.hqmbxxCompletedHandler, value)));
            }
            remove {
                this.hqmbxxCompletedHandler = ((hqmbxxCompletedEventHandler)(System.Delegate.Remove(this.hqmbxxCompletedHandler, value)));
            }
        }
        
        /// <summary>
        /// fwjl_85Completed follows the same Combine and Remove pattern, with
        /// fwjl_85CompletedHandler as its backing field.
        /// </summary>
        public event fwjl_85CompletedEventHandler fwjl_85Completed {
            add {
                this.fwjl_85CompletedHandler = ((fwjl_85CompletedEventHandler)(System.Delegate.Combine(this.fwjl_85CompletedHandler, value)));
            }
            remove {
                this.fwjl_85CompletedHandler = ((fwjl_85CompletedEventHandler)(System.Delegate.Remove(this.fwjl_85CompletedHandler, value)));
            }
        }
    }
}
