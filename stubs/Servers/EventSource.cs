// Stand-in part shared by the acquisition-server and reader stand-ins: the connection point of a COM
// server (IConnectionPointContainer/IConnectionPoint) through which its interop class advises one sink,
// and the delivery of every event on the thread that created the server (a COM STA server's calls reach
// its client on the client's thread).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading;
using System.Threading.Tasks;

namespace Stubs.Servers
{
    public class EventSource<T> : IConnectionPointContainer, IConnectionPoint where T : class
    {
        private const int CONNECT_E_NOCONNECTION = unchecked((int)0x80040200);
        private readonly Dictionary<int, T> sinks = new Dictionary<int, T>();
        private readonly SynchronizationContext context = SynchronizationContext.Current;
        private int nextCookie = 1;

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            if (riid != typeof(T).GUID) throw new COMException("No connection point for " + riid, CONNECT_E_NOCONNECTION);
            ppCP = this;
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { throw new NotSupportedException(); }

        public void Advise(object pUnkSink, out int pdwCookie)
        {
            lock (sinks) { pdwCookie = nextCookie++; sinks.Add(pdwCookie, (T)pUnkSink); }
        }

        public void Unadvise(int dwCookie) { lock (sinks) sinks.Remove(dwCookie); }

        public void GetConnectionInterface(out Guid pIID) { pIID = typeof(T).GUID; }

        public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC) { ppCPC = this; }

        public void EnumConnections(out IEnumConnections ppEnum) { throw new NotSupportedException(); }

        protected IList<T> Sinks { get { lock (sinks) return sinks.Values.ToList(); } }

        /// <summary>Calls each advised sink; a sink that fails does not stop the others (COM ignores a failed callback).</summary>
        protected void Fire(Action<T> call) { Post(() => Each(Sinks, call)); }

        protected static void Each<TSink>(IEnumerable<TSink> targets, Action<TSink> call)
        {
            foreach (TSink sink in targets)
            {
                try { call(sink); }
                catch (Exception ex) { Trace.TraceWarning(ex.ToString()); }
            }
        }

        /// <summary>Runs the action on the creator's thread, or at once where the creator had no message loop.</summary>
        protected void Post(Action action)
        {
            if (context == null) action();
            else context.Post(_ => action(), null);
        }

        /// <summary>Runs the action on the creator's thread after the given time.</summary>
        protected void After(int milliseconds, Action action)
        {
            Task.Delay(milliseconds).ContinueWith(_ => Post(action));
        }
    }
}
