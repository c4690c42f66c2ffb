using System;
using System.Collections.Generic;
using Microsoft.Win32;

/// <summary>
/// Sets the program's settings key aside for a test, starting it empty, and puts the values that
/// were there back afterwards.
/// </summary>
public sealed class RegistrySandbox : IDisposable
{
    private readonly Dictionary<string, object> saved = new Dictionary<string, object>();

    public RegistrySandbox()
    {
        using (RegistryKey key = Registry.LocalMachine.CreateSubKey(PdaConstants.registryKey))
        {
            foreach (string name in key.GetValueNames())
            {
                saved[name] = key.GetValue(name);
            }
        }
        Registry.LocalMachine.DeleteSubKeyTree(PdaConstants.registryKey, false);
    }

    public void Dispose()
    {
        Registry.LocalMachine.DeleteSubKeyTree(PdaConstants.registryKey, false);
        using (RegistryKey key = Registry.LocalMachine.CreateSubKey(PdaConstants.registryKey))
        {
            foreach (KeyValuePair<string, object> value in saved)
            {
                key.SetValue(value.Key, value.Value);
            }
        }
    }
}
