using System;
using System.Threading;
using Microsoft.Win32;

namespace QuataRo.Shared.Components
{
    public enum WaitHandleResponse { Succeded, Failed }

    /// <summary>
    /// The named system event that Aggregator2 signals while it works, so that a watchdog can tell
    /// it is alive. The event's name (or why it could not be opened) is recorded in the registry
    /// under the product's key.
    /// </summary>
    public sealed class AggregatorWatchDogEventWaitHandle
    {
        private readonly string name;
        private EventWaitHandle handle;

        public AggregatorWatchDogEventWaitHandle(string name)
        {
            this.name = name;
        }

        /// <summary>Puts a name into the machine-wide (global) namespace of system objects.</summary>
        public static string Format(string name)
        {
            return @"Global\" + name;
        }

        public bool EventWaitHandle(string productName, RegistryKey root)
        {
            string value;
            try
            {
                handle = new EventWaitHandle(false, EventResetMode.AutoReset, name);
                value = name;
            }
            catch (Exception ex)
            {
                value = ex.Message;
            }
            try
            {
                using (RegistryKey key = root.CreateSubKey(@"SOFTWARE\" + productName))
                    key.SetValue("AggregatorWatchDog", value);
            }
            catch (Exception)
            {
            }
            return handle != null;
        }

        public WaitHandleResponse Signal()
        {
            try
            {
                return handle != null && handle.Set() ? WaitHandleResponse.Succeded : WaitHandleResponse.Failed;
            }
            catch (ObjectDisposedException)
            {
                return WaitHandleResponse.Failed;
            }
        }
    }
}

namespace QuataRo.FlowCollector.Configuration
{
    public static class ServiceAggregatorWatchDog
    {
        public static string EventName() => "FlowCollectorAggregatorWatchDog";
    }
}
