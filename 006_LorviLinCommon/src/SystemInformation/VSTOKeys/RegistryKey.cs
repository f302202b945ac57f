/*
 * Models one add-in registry key as a bindable object. It holds the opened base key, the subkey
 * path and a cached LoadBehavior. Derived classes choose the base key and may rewrite FullPath.
 * SetLoadBehaviorFromRegistry fills the cache from the registry. The property setter,
 * FixKeyIfNeeded and DeactivateKeyIfNeeded all write through SetLoadBehavior, which updates the
 * cache and raises PropertyChanged only when it actually changes the value.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using LorviLin.Common.Enums;
using LorviLin.Common.Wpf;

namespace LorviLin.Common.SystemInformation.VSTOKeys;

public class RegistryKey : NotifyPropertyChangedBase
{
    private const string LorviLinKeyPartialPath = "Jalbera.LorviLin";
    private LoadBehavior? _loadBehavior;
    public Microsoft.Win32.RegistryKey BaseKey { get; protected set; }
    public LoadBehavior? LoadBehavior
    {
        get => _loadBehavior;
        // A null assignment is ignored; any other value is written to the registry at once rather
        // than only cached.
        set
        {
            if (value is not { } loadBehavior)
            {
                return;
            }
            
            SetLoadBehavior(loadBehavior);
        }
    }
    public string FullPath { get; protected set; }
    public string SubPath { get; }
    public string AddinFriendlyName { get; set; }
    public string OfficeApplication { get; set; }
    /// <summary>
    /// Keys in user hives count as editable without elevation; any other hive needs the process to
    /// run as admin.
    /// </summary>
    public bool IsEditableInRegistry => BaseKey.Name.Contains("HKEY_USERS") || BaseKey.Name.Contains("HKEY_CURRENT_USER") || Processes.CurrentProcess.ProcessIsRunningAsAdmin();
    public string LoadBehaviorName => LoadBehavior?.ToString() ?? "";

    /// <summary>
    /// Pairs every LoadBehavior member with its display text, for example Loaded_LoadAtStartup with
    /// "ON - Loaded_LoadAtStartup".
    /// </summary>
    public static IEnumerable<KeyValuePair<LoadBehavior, string>> PossibleValues
    {
        get
        {
            return System.Enum.GetValues(typeof(LoadBehavior)).Cast<LoadBehavior>()
                .Select(lb => new KeyValuePair<LoadBehavior, string>(lb, GetLoadBehaviorText(lb)));
        }
    }
    
    private static string GetLoadBehaviorText(LoadBehavior loadBehavior)
    {
        if (loadBehavior == Enums.LoadBehavior.Loaded_LoadAtStartup)
        {
            return $"ON - {loadBehavior}";
        }

        if (loadBehavior == Enums.LoadBehavior.Unloaded_LoadAtStartup)
        {
            return $"OFF - {loadBehavior}";
        }
        
        return loadBehavior.ToString();
    }
    
    protected RegistryKey(Microsoft.Win32.RegistryKey baseKey, string subPath)
    {
        BaseKey = baseKey;
        SubPath = subPath;
        FullPath = Path.Combine(BaseKey.Name, SubPath);
    }

    public virtual string FixKeyIfNeeded() 
    {
        return SetLoadBehavior(Enums.LoadBehavior.Loaded_LoadAtStartup);
    }
    
    public string DeactivateKeyIfNeeded() 
    {
       return SetLoadBehavior(Enums.LoadBehavior.Unloaded_LoadAtStartup);
    }

    /// <summary>
    /// Returns the full registry key name when it writes a value, and "" when the key is missing or
    /// already holds the expected value; the cache stays untouched in both "" cases.
    /// </summary>
    private string SetLoadBehavior(Enums.LoadBehavior expectedLoadBehavior)
    {
        using var registryKey = BaseKey.OpenSubKey(SubPath, true);
        if (registryKey == null)
        {
            return "";
        }

        // A missing value reads as -1, and a value that is not a DWORD becomes null through the
        // as-cast, so neither matches and both get overwritten with the int.
        if ((registryKey.GetValue(Constants.LoadBehavior, -1) as int?) == (int)expectedLoadBehavior)
        {
            return "";
        }
        
        registryKey.SetValue(Constants.LoadBehavior, (int)expectedLoadBehavior);
        _loadBehavior = expectedLoadBehavior;
        NotifyPropertyChanged(nameof(LoadBehavior));
        return registryKey.Name;
    }

    public bool IsLorviLinKey()
    {
        // Registry key names ignore case.
        return FullPath.IndexOf(LorviLinKeyPartialPath, StringComparison.OrdinalIgnoreCase) >= 0;
    }

    /// <summary>
    /// Leaves the cache null when the key or its LoadBehavior value is missing, or when the stored
    /// number matches no enum member.
    /// </summary>
    public void SetLoadBehaviorFromRegistry()
    {
        var loadBehaviorKeyValue = RegistryKeyHelper.GetKeyLoadBehaviorValue(BaseKey, SubPath);
        if (string.IsNullOrEmpty(loadBehaviorKeyValue))
        {
            _loadBehavior = null;
            return;
        }

        // Enum.Parse accepts numeric text, so a stored DWORD such as 3 arrives as "3" and parses
        // even when no member has that value; the next check rejects such values.
        var loadBehavior = (LoadBehavior)System.Enum.Parse(typeof(LoadBehavior), loadBehaviorKeyValue);
        var loadBehaviorIsInvalid = PossibleValues.All(v => v.Key != loadBehavior);
        if (loadBehaviorIsInvalid)
        {
            _loadBehavior = null;
            return;
        }
        _loadBehavior = loadBehavior;
    }
}
