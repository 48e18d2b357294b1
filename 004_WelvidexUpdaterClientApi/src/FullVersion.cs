/*
 * A version with a fourth build number, kept alongside the three parts that PartialVersion holds.
 */
namespace Welvidex.Updater.ClientApi
{
    public class FullVersion : PartialVersion
    {
        public FullVersion(int major, int minor, int revision, int build)
            : base(major, minor, revision)
        {
            this.Build = build;
        }

        internal int Build { get; }
    }
}
