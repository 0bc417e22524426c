/*
 * Two public mutable flags, both false until a caller sets them.
 */
namespace GameLoader
{
    internal sealed class LaunchResult
    {
        public bool closeHost = false;
        public bool ready = false;
    }
}
