// The global class Loader shares its name with the update-check window's namespace Loader.
extern alias plugins;
using System;
using System.CodeDom.Compiler;
using System.IO;
using Google.Desktop;
using Microsoft.CSharp;
using Xunit;

public class PluginLoaderTests
{
    [Fact]
    public void LoadCreatesThePlugIn()
    {
        var found = new plugins::Loader().Load(PluginDir());
        Assert.Equal("Search", Assert.Single(found).GetType().Name);
    }

    [Fact]
    public void LoadSkipsLoadedNonAssemblyAndMissing()
    {
        var dir = PluginDir();
        File.WriteAllText(Path.Combine(dir, "notes.dll"), "not an assembly");
        var loader = new plugins::Loader();
        var first = Assert.Single(loader.Load(dir));
        Assert.Same(first, Assert.Single(loader.Load(dir)));
        Assert.Empty(new plugins::Loader().Load(Path.Combine(dir, "missing")));
    }

    // A new folder holding Search.dll, a plug-in with one public class implementing ICustomSearch
    // (through an abstract base, beside an interface deriving from it).
    static string PluginDir()
    {
        var dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(dir);
        var options = new CompilerParameters(new[] { typeof(ICustomSearch).Assembly.Location }, Path.Combine(dir, "Search.dll"));
        var result = new CSharpCodeProvider().CompileAssemblyFromSource(options, "public abstract class Base : Google.Desktop.ICustomSearch { } public interface IMore : Google.Desktop.ICustomSearch { } public class Search : Base { }");
        Assert.Empty(result.Errors);
        return dir;
    }
}
