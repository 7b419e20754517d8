// JB7Setup.cs - STAND-IN for the engine installer's registry step.
// The add-ins read two values the real installer writes; this console program writes them
// through Microsoft.Win32.Registry (under Mono the registry is kept in files:
// ~/.mono/registry for HKCU, /etc/mono/registry for HKLM, or $MONO_REGISTRY_PATH).
//   usage: mono JB7Setup.exe [UseLanguage] [Title]
//   HKCU\Software\Quatevel\jBeijing7  UseLanguage (string, default "15")
//   HKLM\Software\Quatevel\jBeijing7  TITLE       (string, default "J北京7")
using System;
using Microsoft.Win32;

public static class JB7Setup
{
    private const string Key = @"Software\Quatevel\jBeijing7";

    private static int Main(string[] args)
    {
        string useLanguage = args.Length > 0 ? args[0] : "15";
        string title = args.Length > 1 ? args[1] : "J北京7";
        try
        {
            Write(useLanguage, title);
        }
        catch (Exception e)
        {
            Console.Error.WriteLine("JB7Setup: cannot write the registry: " + e.Message);
            return 1;
        }
        Console.WriteLine("JB7Setup: HKCU\\" + Key + " UseLanguage=" + useLanguage
                          + ", HKLM\\" + Key + " TITLE=" + title);
        return 0;
    }

    /// <summary>Writes the two installer values (tests call this too).</summary>
    public static void Write(string useLanguage, string title)
    {
        using (RegistryKey k = Registry.CurrentUser.CreateSubKey(Key))
        {
            k.SetValue("UseLanguage", useLanguage, RegistryValueKind.String);
            k.Flush();
        }
        using (RegistryKey k = Registry.LocalMachine.CreateSubKey(Key))
        {
            k.SetValue("TITLE", title, RegistryValueKind.String);
            k.Flush();
        }
    }
}
