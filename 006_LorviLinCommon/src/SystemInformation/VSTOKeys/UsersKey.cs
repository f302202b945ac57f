/*
 * A RegistryKey rooted at HKEY_USERS, with subPath relative to that hive.
 */
using Microsoft.Win32;

namespace LorviLin.Common.SystemInformation.VSTOKeys;

public class UsersKey : RegistryKey
{
    public UsersKey(string subPath) : base(Registry.Users, subPath)
    {
    }
    
}
