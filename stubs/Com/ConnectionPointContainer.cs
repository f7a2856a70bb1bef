// Stand-in for a COM object's event source (IConnectionPointContainer and its connection points).
// There is no COM here: it keeps the sinks advised on each source interface and fires an event by
// handing every advised sink to the caller, which calls it through that source interface.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices.ComTypes;

namespace Stubs.Com
{
    public sealed class ConnectionPointContainer : IConnectionPointContainer
    {
        private readonly Dictionary<Guid, ConnectionPoint> _points = new Dictionary<Guid, ConnectionPoint>();

        public void FindConnectionPoint(ref Guid riid, out IConnectionPoint ppCP)
        {
            if (!_points.TryGetValue(riid, out ConnectionPoint point))
            {
                point = new ConnectionPoint(this, riid);
                _points.Add(riid, point);
            }
            ppCP = point;
        }

        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum)
        {
            throw new NotSupportedException();
        }

        /// <summary>The sinks advised on the source interface <paramref name="iid"/>, in the order advised.</summary>
        public IReadOnlyCollection<object> Sinks(Guid iid)
        {
            return _points.TryGetValue(iid, out ConnectionPoint point) ? point.Sinks.Values : new List<object>();
        }

        /// <summary>Fires an event: hands each sink advised on <paramref name="iid"/> to <paramref name="call"/>.</summary>
        public void Fire(Guid iid, Action<object> call)
        {
            foreach (object sink in new List<object>(Sinks(iid)))
            {
                call(sink);
            }
        }

        private sealed class ConnectionPoint : IConnectionPoint
        {
            internal readonly SortedDictionary<int, object> Sinks = new SortedDictionary<int, object>();
            private readonly ConnectionPointContainer _container;
            private readonly Guid _iid;
            private int _lastCookie;

            internal ConnectionPoint(ConnectionPointContainer container, Guid iid)
            {
                _container = container;
                _iid = iid;
            }

            public void Advise(object pUnkSink, out int pdwCookie)
            {
                pdwCookie = ++_lastCookie;
                Sinks.Add(pdwCookie, pUnkSink);
            }

            public void Unadvise(int dwCookie)
            {
                if (!Sinks.Remove(dwCookie))
                {
                    throw new ArgumentException("No sink is advised with cookie " + dwCookie + ".");
                }
            }

            public void GetConnectionInterface(out Guid pIID)
            {
                pIID = _iid;
            }

            public void GetConnectionPointContainer(out IConnectionPointContainer ppCPC)
            {
                ppCPC = _container;
            }

            public void EnumConnections(out IEnumConnections ppEnum)
            {
                throw new NotSupportedException();
            }
        }
    }
}
