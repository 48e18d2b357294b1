/*
 * Holds a three-part version fixed at construction; the internal getters let only this assembly
 * read the parts.
 */
namespace Welvidex.Updater.ClientApi
{
    public class PartialVersion
    {
        public PartialVersion(int major, int minor, int revision)
        {
            this.Major = major;
            this.Minor = minor;
            this.Revision = revision;
        }

        internal int Major { get; }

        internal int Minor { get; }

        internal int Revision { get; }
    }
}
