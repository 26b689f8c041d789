// Stands in for Add-in Express (AddinExpress.RTD): the RTD server module, which Excel (the Excel stand-in) reaches
// as an IRtdServer, and its topics. A call's strings pick the topic whose String01..String06 fit them; the
// topic's RefreshData handler gives the cell its value.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading;
using AddinExpress.MSO;
using Excel = Microsoft.Office.Interop.Excel;

namespace AddinExpress.RTD
{
    public class ADXErrorEventArgs : EventArgs
    {
        internal ADXErrorEventArgs(Exception error) { ADXError = error; }
        public Exception ADXError { get; }
        public bool Handled { get; set; }
    }

    public delegate void ADXRTDError_EventHandler(ADXErrorEventArgs e);

    public delegate object ADXRTDRefreshData_EventHandler(object sender);

    public class ADXRTDTopic : Component
    {
        public ADXRTDTopic(IContainer container) { container?.Add(this); }

        public string String01 { get; set; }
        public string String02 { get; set; }
        public string String03 { get; set; }
        public string String04 { get; set; }
        public string String05 { get; set; }
        public string String06 { get; set; }
        public object Tag { get; set; }

        public event ADXRTDRefreshData_EventHandler RefreshData;

        internal string[] Strings => new[] { String01, String02, String03, String04, String05, String06 };

        // "*" fits anything, even a missing string; an unset topic string fits only a missing or empty one.
        internal bool Fits(string[] call)
        {
            if (call.Length == 0 || call.Length > 6) return false;
            var own = Strings;
            for (int i = 0; i < 6; i++)
            {
                string mine = own[i] ?? "", theirs = i < call.Length ? call[i] : "";
                if (mine != "*" && !string.Equals(mine, theirs, StringComparison.OrdinalIgnoreCase)) return false;
            }
            return true;
        }

        // One connected cell: a copy holding the call's own strings, with the same handlers.
        internal ADXRTDTopic Connect(string[] call)
        {
            string At(int i) => i < call.Length ? call[i] : "";
            var copy = new ADXRTDTopic(null)
            {
                String01 = At(0), String02 = At(1), String03 = At(2),
                String04 = At(3), String05 = At(4), String06 = At(5),
                Tag = Tag
            };
            copy.RefreshData = RefreshData;
            return copy;
        }

        internal object Raise() { return RefreshData?.Invoke(this); }
    }

    public class ADXRTDServerModule : Component, Excel.IRtdServer
    {
        readonly Dictionary<int, ADXRTDTopic> connected = new Dictionary<int, ADXRTDTopic>();
        readonly Dictionary<int, object> values = new Dictionary<int, object>();
        Excel.IRTDUpdateEvent callback;
        System.Threading.Timer timer;
        int notified;
        bool refreshing;

        public ADXRTDServerModule() { CurrentInstance = this; }

        public static ADXRTDServerModule CurrentInstance { get; private set; }

        /// <summary>
        /// This method and ADXRTDServerUnregister are empty in this stub, so no COM class is
        /// registered. Add-in Express registers or unregisters the RTD server here.
        /// </summary>
        public static void ADXRTDServerRegister(Type t) { }
        public static void ADXRTDServerUnregister(Type t) { }

        public virtual IContainer GetContainer() { return null; }

        // Milliseconds between the module's update notices to Excel.
        public int Interval { get; set; }

        public event ADXRTDError_EventHandler OnError;

        int Excel.IRtdServer.ServerStart(Excel.IRTDUpdateEvent CallbackObject)
        {
            callback = CallbackObject;
            if (Interval > 0) timer = new System.Threading.Timer(_ => Notify(), null, Interval, Interval);
            return 1;
        }

        // On the timer's thread, one notice at a time: the next waits until Excel has fetched the values.
        void Notify()
        {
            var target = callback;
            if (target == null || connected.Count == 0 || Interlocked.Exchange(ref notified, 1) == 1) return;
            target.UpdateNotify();
        }

        object Excel.IRtdServer.ConnectData(int TopicID, ref Array Strings, ref bool GetNewValues)
        {
            string[] call = Strings.Cast<object>().Select(o => Convert.ToString(o)).ToArray();
            var topic = (GetContainer()?.Components.OfType<ADXRTDTopic>() ?? Enumerable.Empty<ADXRTDTopic>())
                .FirstOrDefault(t => t.Fits(call));
            if (topic == null) return ErrorValues.NA;
            var connection = topic.Connect(call);
            connected[TopicID] = connection;
            GetNewValues = true;
            object value;
            if (!TryRaise(connection, out value)) value = ErrorValues.Value;
            values[TopicID] = value;
            return value;
        }

        // The connected topics' handlers again; returns the values that changed as [0, i] topic id, [1, i] value.
        Array Excel.IRtdServer.RefreshData(ref int TopicCount)
        {
            var changed = new List<KeyValuePair<int, object>>();
            if (!refreshing)
            {
                refreshing = true;
                try
                {
                    foreach (var pair in connected.ToList())
                    {
                        object value;
                        if (!TryRaise(pair.Value, out value)) continue;
                        object old;
                        if (values.TryGetValue(pair.Key, out old) && Equals(old, value)) continue;
                        values[pair.Key] = value;
                        changed.Add(new KeyValuePair<int, object>(pair.Key, value));
                    }
                }
                finally
                {
                    refreshing = false;
                    Interlocked.Exchange(ref notified, 0);
                }
            }
            var result = new object[2, changed.Count];
            for (int i = 0; i < changed.Count; i++)
            {
                result[0, i] = changed[i].Key;
                result[1, i] = changed[i].Value;
            }
            TopicCount = changed.Count;
            return result;
        }

        void Excel.IRtdServer.DisconnectData(int TopicID)
        {
            connected.Remove(TopicID);
            values.Remove(TopicID);
        }

        int Excel.IRtdServer.Heartbeat() { return 1; }

        void Excel.IRtdServer.ServerTerminate()
        {
            timer?.Dispose();
            timer = null;
            callback = null;
            connected.Clear();
            values.Clear();
        }

        // A handler's exception goes to OnError; unhandled, it is printed.
        bool TryRaise(ADXRTDTopic topic, out object value)
        {
            object result = null;
            bool ok = false;
            ADXHost.Print(ADXHost.Raise(() => { result = topic.Raise(); ok = true; }, RaiseOnError));
            value = result;
            return ok;
        }

        bool RaiseOnError(Exception ex)
        {
            var e = new ADXErrorEventArgs(ex);
            OnError?.Invoke(e);
            return e.Handled;
        }
    }
}
