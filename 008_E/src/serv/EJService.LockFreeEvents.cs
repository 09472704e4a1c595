/*
 * Gives nine completion events of the EJService SOAP client proxy custom add and remove accessors
 * that change their delegate fields without taking a lock. Each accessor reads the field once,
 * builds a new combined or reduced delegate from that snapshot, and publishes it with
 * Interlocked.CompareExchange only if the field still holds the snapshot. When another thread has
 * swapped the field in between, the loop starts again from the value CompareExchange handed back,
 * so no concurrent subscription or unsubscription is lost. Each accessor pair touches only its own
 * field, so the events share no state and callers may subscribe in any order.
 */
namespace E筋模板.serv {
    using System.Web.Services;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    public partial class EJService : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        /// <remarks/>
        public event sjksjCompletedEventHandler sjksjCompleted {
            // Subscription appends value to the end of the invocation list held in
            // databaseQueryHandlers; a null value leaves the list as it is, and adding the same
            // handler twice makes it run twice.
            add {
                // The field is read only here; later passes of the loop reuse the value
                // CompareExchange returned instead of reading the field again.
                sjksjCompletedEventHandler current = databaseQueryHandlers;
                sjksjCompletedEventHandler previous;
                do {
                    previous = current;
                    // Delegate.Combine builds a new delegate and leaves previous untouched, so a
                    // thread already invoking the old list sees a consistent set of handlers; with
                    // previous null the result is value itself.
                    sjksjCompletedEventHandler combined = (sjksjCompletedEventHandler)Delegate.Combine(previous, value);
                    // CompareExchange writes combined only if the field still equals previous, and
                    // returns what the field held. Example: the field holds A, this thread builds
                    // A+B, another thread stores A+C first; the call returns A+C without writing,
                    // and the next pass builds A+C+B.
                    current = System.Threading.Interlocked.CompareExchange<sjksjCompletedEventHandler>(ref databaseQueryHandlers, combined, previous);
                } while ((object)current != (object)previous);
            }
            // Delegate.Remove drops the last occurrence of value from the list; a handler that is
            // not subscribed leaves the same reference in place, and removing the only handler
            // stores null.
            remove {
                sjksjCompletedEventHandler current = databaseQueryHandlers;
                sjksjCompletedEventHandler previous;
                do {
                    previous = current;
                    sjksjCompletedEventHandler reduced = (sjksjCompletedEventHandler)Delegate.Remove(previous, value);
                    // The loop test casts both sides to object so it compares references, as
                    // CompareExchange does; the delegate == operator compares invocation lists and
                    // could end the loop on an equal but different instance that was never
                    // written.
                    current = System.Threading.Interlocked.CompareExchange<sjksjCompletedEventHandler>(ref databaseQueryHandlers, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event hqgxsjCompletedEventHandler hqgxsjCompleted {
            // Same add pattern over hqgxsjCompleted2. Each failed pass means another writer
            // changed this field and succeeded, so some thread always makes progress and retries
            // grow only with contention on this one field.
            add {
                hqgxsjCompletedEventHandler current = hqgxsjCompleted2;
                hqgxsjCompletedEventHandler previous;
                do {
                    previous = current;
                    hqgxsjCompletedEventHandler combined = (hqgxsjCompletedEventHandler)Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<hqgxsjCompletedEventHandler>(ref hqgxsjCompleted2, combined, previous);
                } while ((object)current != (object)previous);
            }
            // Remove mirrors add: the reduced list is built from the snapshot, and a handler that
            // another thread added meanwhile makes the swap fail and the removal rerun on the
            // newer list, so that handler is kept.
            remove {
                hqgxsjCompletedEventHandler current = hqgxsjCompleted2;
                hqgxsjCompletedEventHandler previous;
                do {
                    previous = current;
                    hqgxsjCompletedEventHandler reduced = (hqgxsjCompletedEventHandler)Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<hqgxsjCompletedEventHandler>(ref hqgxsjCompleted2, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event cxjsgxsjCompletedEventHandler cxjsgxsjCompleted {
            // Same compare-and-swap subscription, over the cxjsgxsjCompletedHandler field.
            add {
                cxjsgxsjCompletedEventHandler current = cxjsgxsjCompletedHandler;
                cxjsgxsjCompletedEventHandler previous;
                do {
                    previous = current;
                    cxjsgxsjCompletedEventHandler combined = (cxjsgxsjCompletedEventHandler)Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<cxjsgxsjCompletedEventHandler>(ref cxjsgxsjCompletedHandler, combined, previous);
                } while ((object)current != (object)previous);
            }
            // Retries until no other thread changed cxjsgxsjCompletedHandler between the read and the swap.
            remove {
                cxjsgxsjCompletedEventHandler current = cxjsgxsjCompletedHandler;
                cxjsgxsjCompletedEventHandler previous;
                do {
                    previous = current;
                    // If value was subscribed several times, one pass removes only its last copy;
                    // each further unsubscribe removes one more.
                    cxjsgxsjCompletedEventHandler reduced = (cxjsgxsjCompletedEventHandler)Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<cxjsgxsjCompletedEventHandler>(ref cxjsgxsjCompletedHandler, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event hqgxsj_szCompletedEventHandler hqgxsj_szCompleted {
            // The backing field here is hqgxsjSzCompleted, whose name differs from the event's;
            // both accessors must keep using that same field, or add and remove would act on
            // different lists.
            add {
                hqgxsj_szCompletedEventHandler current = hqgxsjSzCompleted;
                hqgxsj_szCompletedEventHandler previous;
                do {
                    previous = current;
                    hqgxsj_szCompletedEventHandler combined = (hqgxsj_szCompletedEventHandler)Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<hqgxsj_szCompletedEventHandler>(ref hqgxsjSzCompleted, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                hqgxsj_szCompletedEventHandler current = hqgxsjSzCompleted;
                hqgxsj_szCompletedEventHandler previous;
                do {
                    previous = current;
                    hqgxsj_szCompletedEventHandler reduced = (hqgxsj_szCompletedEventHandler)Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<hqgxsj_szCompletedEventHandler>(ref hqgxsjSzCompleted, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event jmsxfCompletedEventHandler jmsxfCompleted {
            // Subscribing or unsubscribing null is accepted: Combine and Remove then return
            // previous, and the swap rewrites the same reference.
            add {
                jmsxfCompletedEventHandler current = jmsxfCompleted2;
                jmsxfCompletedEventHandler previous;
                do {
                    previous = current;
                    jmsxfCompletedEventHandler combined = (jmsxfCompletedEventHandler)Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<jmsxfCompletedEventHandler>(ref jmsxfCompleted2, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                jmsxfCompletedEventHandler current = jmsxfCompleted2;
                jmsxfCompletedEventHandler previous;
                do {
                    previous = current;
                    jmsxfCompletedEventHandler reduced = (jmsxfCompletedEventHandler)Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<jmsxfCompletedEventHandler>(ref jmsxfCompleted2, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event jxh_tjxxCompletedEventHandler jxh_tjxxCompleted {
            // This event's list lives in addCompletedHandler; the pair follows the same read,
            // build, swap and retry steps as the events above.
            add {
                jxh_tjxxCompletedEventHandler current = addCompletedHandler;
                jxh_tjxxCompletedEventHandler previous;
                do {
                    previous = current;
                    jxh_tjxxCompletedEventHandler combined = (jxh_tjxxCompletedEventHandler)Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<jxh_tjxxCompletedEventHandler>(ref addCompletedHandler, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                jxh_tjxxCompletedEventHandler current = addCompletedHandler;
                jxh_tjxxCompletedEventHandler previous;
                do {
                    previous = current;
                    jxh_tjxxCompletedEventHandler reduced = (jxh_tjxxCompletedEventHandler)Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<jxh_tjxxCompletedEventHandler>(ref addCompletedHandler, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event jxh_scxxCompletedEventHandler jxh_scxxCompleted {
            // Backed by deleteCompletedHandler; no other accessor in this class writes that field,
            // so contention comes only from other threads using this same event.
            add {
                jxh_scxxCompletedEventHandler current = deleteCompletedHandler;
                jxh_scxxCompletedEventHandler previous;
                do {
                    previous = current;
                    jxh_scxxCompletedEventHandler combined = (jxh_scxxCompletedEventHandler)Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<jxh_scxxCompletedEventHandler>(ref deleteCompletedHandler, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                jxh_scxxCompletedEventHandler current = deleteCompletedHandler;
                jxh_scxxCompletedEventHandler previous;
                do {
                    previous = current;
                    jxh_scxxCompletedEventHandler reduced = (jxh_scxxCompletedEventHandler)Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<jxh_scxxCompletedEventHandler>(ref deleteCompletedHandler, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event jxh_xgxxCompletedEventHandler jxh_xgxxCompleted {
            // Backed by updateCompletedHandler, handled with the same compare-and-swap loop.
            add {
                jxh_xgxxCompletedEventHandler current = updateCompletedHandler;
                jxh_xgxxCompletedEventHandler previous;
                do {
                    previous = current;
                    jxh_xgxxCompletedEventHandler combined = (jxh_xgxxCompletedEventHandler)Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<jxh_xgxxCompletedEventHandler>(ref updateCompletedHandler, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                jxh_xgxxCompletedEventHandler current = updateCompletedHandler;
                jxh_xgxxCompletedEventHandler previous;
                do {
                    previous = current;
                    jxh_xgxxCompletedEventHandler reduced = (jxh_xgxxCompletedEventHandler)Delegate.Remove(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<jxh_xgxxCompletedEventHandler>(ref updateCompletedHandler, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
        
        /// <remarks/>
        public event jxh_cxxxCompletedEventHandler jxh_cxxxCompleted {
            // Backed by queryCompletedHandler; the loop exits only after one CompareExchange has
            // stored the list built from the value it replaced.
            add {
                jxh_cxxxCompletedEventHandler current = queryCompletedHandler;
                jxh_cxxxCompletedEventHandler previous;
                do {
                    previous = current;
                    // Handlers in this list run in the order they were added, because Combine
                    // places value after previous.
                    jxh_cxxxCompletedEventHandler combined = (jxh_cxxxCompletedEventHandler)Delegate.Combine(previous, value);
                    current = System.Threading.Interlocked.CompareExchange<jxh_cxxxCompletedEventHandler>(ref queryCompletedHandler, combined, previous);
                } while ((object)current != (object)previous);
            }
            remove {
                jxh_cxxxCompletedEventHandler current = queryCompletedHandler;
                jxh_cxxxCompletedEventHandler previous;
                do {
                    previous = current;
                    jxh_cxxxCompletedEventHandler reduced = (jxh_cxxxCompletedEventHandler)Delegate.Remove(previous, value);
                    // The field is passed by ref, so CompareExchange swaps the field itself;
                    // passing a copied local would let the swap succeed while leaving the field
                    // unchanged.
                    current = System.Threading.Interlocked.CompareExchange<jxh_cxxxCompletedEventHandler>(ref queryCompletedHandler, reduced, previous);
                } while ((object)current != (object)previous);
            }
        }
    }
}
