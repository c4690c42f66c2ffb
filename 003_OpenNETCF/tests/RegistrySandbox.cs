using System;
using System.Collections.Generic;
using System.Threading;
using Microsoft.Win32;

/// <summary>
/// Sets the program's settings key aside for a test, starting it empty, and puts the values that
/// were there back afterwards.
/// </summary>
public sealed class RegistrySandbox : IDisposable
{
    private readonly Dictionary<string, object> saved = new Dictionary<string, object>();

    static RegistrySandbox()
    {
        // Mono writes a changed registry key to disk from a timer three seconds later. Letting
        // those timers run before the test domain unloads keeps its unload from aborting the
        // timer thread in the middle of its work, which hangs Mono.
        AppDomain.CurrentDomain.DomainUnload += delegate { Thread.Sleep(3500); };
    }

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
