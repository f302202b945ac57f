using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.Win32;
using Microsoft.Win32.SafeHandles;

namespace RegistryUtils
{
    /// <summary>
    /// Watches one registry key on a thread of its own and raises RegChanged on every change that
    /// RegChangeNotifyFilter names. It waits on advapi32's RegNotifyChangeKeyValue, a Windows DLL:
    /// where it is missing (Mono) the thread raises Error and ends.
    /// </summary>
    public class RegistryMonitor : IDisposable
    {
        private readonly RegistryHive _hive;
        private readonly string _subPath;
        private readonly RegistryView _view;
        private readonly ManualResetEvent _stopEvent = new ManualResetEvent(false);
        private Thread _thread;

        public event EventHandler RegChanged;

        public event ErrorEventHandler Error;

        public RegChangeNotifyFilter RegChangeNotifyFilter { get; set; } = RegChangeNotifyFilter.Key
            | RegChangeNotifyFilter.Attribute | RegChangeNotifyFilter.Value | RegChangeNotifyFilter.Security;

        public string KeyFullName { get; }

        /// <summary>
        /// Takes a full name such as "HKEY_USERS\&lt;user&gt;\SOFTWARE\...", opened in the default view.
        /// Its callers build it with Path.Combine, which joins with '/' under Mono.
        /// </summary>
        public RegistryMonitor(string keyFullName)
            : this(GetHive(keyFullName.Split(new[] { '\\', '/' }, 2)[0]), keyFullName.Split(new[] { '\\', '/' }, 2)[1], keyFullName, RegistryView.Default)
        {
        }

        public RegistryMonitor(RegistryHive hive, string subPath, string keyFullName, RegistryView view)
        {
            _hive = hive;
            _subPath = subPath;
            _view = view;
            KeyFullName = keyFullName;
        }

        private static RegistryHive GetHive(string hiveName)
        {
            switch (hiveName)
            {
                case "HKEY_LOCAL_MACHINE":
                    return RegistryHive.LocalMachine;
                case "HKEY_CURRENT_USER":
                    return RegistryHive.CurrentUser;
                default:
                    return RegistryHive.Users;
            }
        }

        public void Start()
        {
            if (_thread != null)
            {
                return;
            }

            _stopEvent.Reset();
            _thread = new Thread(Monitor) { IsBackground = true, Name = $"{nameof(RegistryMonitor)} {KeyFullName}" };
            _thread.Start();
        }

        public void Stop()
        {
            if (_thread == null)
            {
                return;
            }

            _stopEvent.Set();
            _thread.Join();
            _thread = null;
        }

        public void Dispose()
        {
            Stop();
            _stopEvent.Dispose();
        }

        private void Monitor()
        {
            try
            {
                using (var baseKey = RegistryKey.OpenBaseKey(_hive, _view))
                using (var key = baseKey.OpenSubKey(_subPath, false) ?? throw new IOException($"{KeyFullName} not found"))
                using (var changed = new AutoResetEvent(false))
                {
                    var waitHandles = new WaitHandle[] { changed, _stopEvent };
                    while (true)
                    {
                        // Asynchronous: returns at once, and the change sets the event.
                        var result = RegNotifyChangeKeyValue(key.Handle, false, RegChangeNotifyFilter, changed.SafeWaitHandle, true);
                        if (result != 0)
                        {
                            throw new Win32Exception(result);
                        }

                        if (WaitHandle.WaitAny(waitHandles) == 1)
                        {
                            return;
                        }

                        RegChanged?.Invoke(this, EventArgs.Empty);
                    }
                }
            }
            catch (Exception e)
            {
                Error?.Invoke(this, new ErrorEventArgs(e));
            }
        }

        [DllImport("advapi32.dll")]
        private static extern int RegNotifyChangeKeyValue(SafeRegistryHandle hKey, bool bWatchSubtree,
            RegChangeNotifyFilter dwNotifyFilter, SafeWaitHandle hEvent, bool fAsynchronous);
    }
}
