using System;
using System.Collections.Generic;
using NorvoRa;
using Stubs.Com;
using Xunit;

namespace NorvoRa.Tests
{
    public class ErrorsEventProviderTests
    {
        private static readonly Guid SourceId = typeof(__xnErrors).GUID;
        private readonly ConnectionPointContainer _source = new ConnectionPointContainer();

        private void FireOnError(int number)
        {
            _source.Fire(SourceId, sink => ((__xnErrors)sink).OnError(number, "Overflow", "Module1", "help.chm", 7, 5));
        }

        [Fact]
        public void OnErrorReachesTheHandlerWithItsArguments()
        {
            __xnErrors_Event events = new __xnErrors_EventProvider(_source);
            var received = new List<string>();
            events.OnError += (number, description, source, helpFile, helpContext, lastDllError) =>
                received.Add($"{number}|{description}|{source}|{helpFile}|{helpContext}|{lastDllError}");

            FireOnError(6);

            Assert.Equal(new[] { "6|Overflow|Module1|help.chm|7|5" }, received);
        }

        [Fact]
        public void RemovedHandlerIsUnadvisedAndNoLongerCalled()
        {
            __xnErrors_Event events = new __xnErrors_EventProvider(_source);
            var calls = new List<string>();
            __xnErrors_OnErrorEventHandler first = (n, d, s, h, c, l) => calls.Add("first");
            __xnErrors_OnErrorEventHandler second = (n, d, s, h, c, l) => calls.Add("second");
            events.OnError += first;
            events.OnError += second;

            events.OnError -= first;
            FireOnError(1);

            Assert.Equal(new[] { "second" }, calls);
            Assert.Single(_source.Sinks(SourceId));
        }

        [Fact]
        public void DisposeUnadvisesEverySink()
        {
            var provider = new __xnErrors_EventProvider(_source);
            __xnErrors_Event events = provider;
            events.OnError += (n, d, s, h, c, l) => { };
            events.OnError += (n, d, s, h, c, l) => { };

            provider.Dispose();

            Assert.Empty(_source.Sinks(SourceId));
        }
    }
}
