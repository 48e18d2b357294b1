namespace Welvidex.Common.About
{
    // Items of the lists the host's About window and its ITools exchange. The library reads no
    // member of them.

    public class pairFeatureInfo
    {
    }

    public class Component
    {
    }

    public class LicenseSummary
    {
    }

    public class LicenseDetail
    {
    }
}
