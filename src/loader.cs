/*
 * Loads each not-yet-seen DLL in a directory and creates one instance of every exported
 * non-abstract type implementing ICustomSearch, keeping instances across calls.
 */
using System;
using System.IO;
using System.Reflection;
using System.Collections;
using Google.Desktop;

public class Loader : ILoader
{
  private ArrayList dlls_ = new ArrayList();
  private ArrayList searches_ = new ArrayList();

  public Loader()
  {
  }

  private bool IsAlreadyLoaded(string dll)
  {
    foreach (string loaded_dll in dlls_)
    {
      // Paths compare case-insensitively.
      if (string.Compare(loaded_dll, dll, true) == 0) return true;
    }
    return false;
  }

  public ICustomSearch[] Load(string plugin_dir)
  {
    string[] dlls;
    try
    {
      dlls = Directory.GetFiles(plugin_dir, "*.dll");
    }
    catch(IOException)
    {
      // A missing directory, or any other IOException, yields no DLLs.
      string[] empty = {};
      dlls = empty;
    }

    foreach (string dll in dlls)
    {
      if (IsAlreadyLoaded(dll)) continue;

      // Recorded before loading, so a bad image is never retried on later calls.
      dlls_.Add(dll);
      Assembly a;
      try
      {
        a = Assembly.LoadFrom(dll);
      }
      catch (BadImageFormatException)
      {
        continue;
      }

      Type[] types = a.GetExportedTypes();
      foreach (Type t in types)
      {
        IList interfaces = t.GetInterfaces();
        if (interfaces.Contains(typeof(ICustomSearch)) && !t.IsAbstract)
        {
          ICustomSearch inst = (ICustomSearch)Activator.CreateInstance(t);
          searches_.Add(inst);
        }
      }
    }

    // Includes instances from earlier calls.
    return (ICustomSearch[])searches_.ToArray(typeof(ICustomSearch));
  }
}
