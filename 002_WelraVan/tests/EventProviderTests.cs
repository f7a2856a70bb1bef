using System;
using System.Collections.Generic;
using Stubs.Com;
using WelraVan;
using Xunit;

namespace WelraVan.Tests
{
    public class DialogsEventProviderTests
    {
        private static readonly Guid SourceId = typeof(__xnDialogs).GUID;
        private readonly ConnectionPointContainer _source = new ConnectionPointContainer();
        private readonly List<string> _calls = new List<string>();

        private void Fire(Action<__xnDialogs> call)
        {
            _source.Fire(SourceId, sink => call((__xnDialogs)sink));
        }

        [Fact]
        public void EveryEventReachesItsHandlerAndRefArgumentsComeBack()
        {
            __xnDialogs_Event events = new __xnDialogs_EventProvider(_source);
            events.WMCommand += (int hDlg, ref int wParam, ref int lParam) => { _calls.Add($"WMCommand {hDlg} {wParam} {lParam}"); wParam = 11; lParam = 12; };
            events.InitDialog += hDlg => _calls.Add($"InitDialog {hDlg}");
            events.FileChange += hDlg => _calls.Add($"FileChange {hDlg}");
            events.FolderChange += hDlg => _calls.Add($"FolderChange {hDlg}");
            events.DialogOK += (ref bool cancel) => { _calls.Add($"DialogOK {cancel}"); cancel = true; };
            events.TypeChange += hDlg => _calls.Add($"TypeChange {hDlg}");
            events.DialogClose += () => _calls.Add("DialogClose");

            int wParam = 1, lParam = 2;
            bool cancel = false;
            Fire(d => d.WMCommand(100, ref wParam, ref lParam));
            Fire(d => d.InitDialog(101));
            Fire(d => d.FileChange(102));
            Fire(d => d.FolderChange(103));
            Fire(d => d.DialogOK(ref cancel));
            Fire(d => d.TypeChange(104));
            Fire(d => d.DialogClose());

            Assert.Equal(new[] { "WMCommand 100 1 2", "InitDialog 101", "FileChange 102", "FolderChange 103",
                "DialogOK False", "TypeChange 104", "DialogClose" }, _calls);
            Assert.Equal((11, 12), (wParam, lParam));
            Assert.True(cancel);
        }

        [Fact]
        public void RemovedHandlerIsUnadvisedAndNoLongerCalled()
        {
            __xnDialogs_Event events = new __xnDialogs_EventProvider(_source);
            __xnDialogs_InitDialogEventHandler first = hDlg => _calls.Add("first");
            events.InitDialog += first;
            events.DialogClose += () => _calls.Add("close");

            events.InitDialog -= first;
            Fire(d => d.InitDialog(1));
            Fire(d => d.DialogClose());

            Assert.Equal(new[] { "close" }, _calls);
            Assert.Single(_source.Sinks(SourceId));
        }

        [Fact]
        public void DisposeUnadvisesEverySink()
        {
            var provider = new __xnDialogs_EventProvider(_source);
            __xnDialogs_Event events = provider;
            events.FileChange += hDlg => { };
            events.TypeChange += hDlg => { };

            provider.Dispose();

            Assert.Empty(_source.Sinks(SourceId));
        }
    }

    public class TimerEventProviderTests
    {
        private static readonly Guid SourceId = typeof(__xnTimer).GUID;
        private readonly ConnectionPointContainer _source = new ConnectionPointContainer();
        private readonly List<string> _calls = new List<string>();

        [Fact]
        public void OnTimerReachesTheRemainingHandlerOnly()
        {
            __xnTimer_Event events = new __xnTimer_EventProvider(_source);
            __xnTimer_OnTimerEventHandler first = () => _calls.Add("first");
            events.OnTimer += first;
            events.OnTimer += () => _calls.Add("second");

            _source.Fire(SourceId, sink => ((__xnTimer)sink).OnTimer());
            events.OnTimer -= first;
            _source.Fire(SourceId, sink => ((__xnTimer)sink).OnTimer());

            Assert.Equal(new[] { "first", "second", "second" }, _calls);
            Assert.Single(_source.Sinks(SourceId));
        }

        [Fact]
        public void DisposeUnadvisesEverySink()
        {
            var provider = new __xnTimer_EventProvider(_source);
            __xnTimer_Event events = provider;
            events.OnTimer += () => { };
            events.OnTimer += () => { };

            provider.Dispose();

            Assert.Empty(_source.Sinks(SourceId));
        }
    }
}
