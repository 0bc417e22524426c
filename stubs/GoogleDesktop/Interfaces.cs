// Stand-in for the desktop-search host's SDK (Google.Desktop's ILoader and ICustomSearch),
// which can't be had here: the members that src/loader.cs uses, nothing more.
namespace Google.Desktop
{
    // What the host calls on a loader.
    public interface ILoader
    {
        ICustomSearch[] Load(string plugin_dir);
    }

    // A plug-in the loader finds; the loader calls none of its members.
    public interface ICustomSearch
    {
    }
}
