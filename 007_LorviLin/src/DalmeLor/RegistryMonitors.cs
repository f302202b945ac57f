/*
 * Keeps registry keys corrected by watching them and re-running each key's fix when a change event
 * fires. TryStartWatch first fixes and watches the machine-wide add-in keys, then the per-user
 * keys from LoadBehaviorUserKey and ResiliencyKey. Every key is fixed once before its monitor
 * starts, and the monitor's RegChanged event is wired to that key's FixKeyIfNeeded.
 * UpdateUserMonitors can run again later to reconcile the user monitors with the keys found now,
 * while StopWatch stops and disposes every monitor in both lists. Monitor errors are only logged,
 * through OnError.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using DalmeLor.VSTOKeys;

namespace DalmeLor
{
    public class RegistryMonitors
    {
        private readonly List<RegistryUtils.RegistryMonitor> _activeLocalMachinesMonitors =
            new List<RegistryUtils.RegistryMonitor>();

        private List<RegistryUtils.RegistryMonitor> _usersMonitors = new List<RegistryUtils.RegistryMonitor>();

        public RegistryMonitors(ILogger logger)
        {
            Logger = logger;
        }

        public bool TryStartWatch()
        {
            try
            {
                StartLocalMachineWatch();
                UpdateUserMonitors();

                // The counts are read after both steps, so they cover only monitors that started
                // successfully.
                Logger.Log($@"Service started (keys monitored: {_usersMonitors.Count} user keys and {_activeLocalMachinesMonitors.Count} machine keys)");
                return true;
            }
            catch (Exception e)
            {
                Logger.Log($"Service failed to start: {e.Message}");
                return false;
            }
        }

        private ILogger Logger { get; }

        private void StartLocalMachineWatch()
        {
            var activeKeys = LoadBehaviorMachineKey.GetMachineKeysThatCanBeMonitored(Logger);
            foreach (var key in activeKeys)
            {
                // Fixing before the watch starts corrects a value that is already wrong, without
                // waiting for a change event.
                key.FixKeyIfNeeded();
                StartMonitor(key);
            }
        }

        private void StartMonitor(LoadBehaviorMachineKey key)
        {
            // Machine keys pass hive, sub path, full path and registry view, while user keys are
            // built from the full path alone.
            var monitor = new RegistryUtils.RegistryMonitor(RegistryHive.LocalMachine, key.SubPath, key.FullPath, key.View)
            {
                 RegChangeNotifyFilter = RegistryUtils.RegChangeNotifyFilter.Value
            };

            // The two-argument overload ignores sender and arguments and drops the bool result.
            monitor.RegChanged += key.FixKeyIfNeeded;
            monitor.Error += OnError;

            monitor.Start();
            // The monitor is tracked only after Start returns, so one whose Start throws is never
            // stopped or disposed later.
            _activeLocalMachinesMonitors.Add(monitor);

            Logger.Log($"Monitoring {key.FullPath}");
        }

        public void UpdateUserMonitors()
        {
            var keysToMonitor = LoadBehaviorUserKey.GetUsersKeysThatCanBeMonitored(Logger).ToList();
            keysToMonitor.AddRange(ResiliencyKey.GetUsersKeysThatCanBeMonitored(Logger));

            // This is the number of keys found, counted before any monitor is started.
            var newKeysCount = keysToMonitor.Count;
            var oldKeysCount = _usersMonitors.Count;
            // The old list is set aside and a fresh one is built, and matched monitors move from
            // old to new, so whatever is left in the old list has no key any more. For example,
            // old A, B, C and keys B, C, D keep B and C, start D and stop A.
            var allOldMonitors = _usersMonitors;
            _usersMonitors = new List<RegistryUtils.RegistryMonitor>();

            foreach (var key in keysToMonitor)
            {
                // Matching compares the monitor's KeyFullName with the key's FullPath, and
                // SingleOrDefault throws if two old monitors share a name. A kept monitor's key is
                // not fixed again.
                var monitorInList = allOldMonitors.SingleOrDefault(mon => mon.KeyFullName == key.FullPath);
                if (monitorInList != null)
                {
                    allOldMonitors.Remove(monitorInList);
                    _usersMonitors.Add(monitorInList);
                    continue;
                }
                key.FixKeyIfNeeded();
                StartMonitorOfUserKey(key);
            }

            // remove old monitor that are left
            foreach (var oldMonitor in allOldMonitors)
            {
                oldMonitor.Stop();
                oldMonitor.Dispose();
            }

            Logger.Log($"Executed {nameof(UpdateUserMonitors)}. {oldKeysCount} keys monitored before, {newKeysCount} keys monitored now.");
        }

        private void StartMonitorOfUserKey(IFixableKey key)
        {
            var monitor = new RegistryUtils.RegistryMonitor(key.FullPath)
            {
                 RegChangeNotifyFilter = RegistryUtils.RegChangeNotifyFilter.Value
            };

            monitor.RegChanged += key.FixKeyIfNeeded;
            monitor.Error += OnError;

            monitor.Start();
            _usersMonitors.Add(monitor);

            Logger.Log($"Monitoring {key.FullPath}");
        }

        /// <summary>
        /// A sender that is a RegistryMonitor gives its key name in the log, and any other sender
        /// gets a generic message.
        /// </summary>
        private void OnError(object sender, ErrorEventArgs e)
        {
            if (sender is RegistryUtils.RegistryMonitor registryMonitor)
            {
                Logger.Log($"Error when monitoring {registryMonitor.KeyFullName}: {e.GetException().Message}");
            }
            else
            {
                Logger.Log($"Error when monitoring registry: {e.GetException().Message}");
            }
        }

        public void StopWatch()
        {
            // An exception while stopping machine monitors skips the user monitors.
            try
            {
                StopLocalMachineWatch();
                StopUserWatch();

                Logger.Log("Service stopped");
            }
            catch (Exception e)
            {
                Logger.Log($"Service failed to stop: {e.Message}");
            }
        }

        private void StopLocalMachineWatch()
        {
            // The list is not cleared, so the disposed monitors stay in it.
            foreach (var key in _activeLocalMachinesMonitors)
            {
                key.Stop();
                key.Dispose();
            }
        }

        private void StopUserWatch()
        {
            foreach (var key in _usersMonitors)
            {
                key.Stop();
                key.Dispose();
            }
        }
    }
}
