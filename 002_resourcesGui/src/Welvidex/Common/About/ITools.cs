/*
 * Declares the services the About window relies on: translated prompts with an optional fallback,
 * license feature and summary queries, the EULA filename, and named-user connection state with
 * remaining offline time.
 */
using System.Collections.Generic;

namespace Welvidex.Common.About
{
    public interface ITools
    {
        string getPrompt(int idString);
        string getPrompt(int idString, string fallback);

        List<LicenseDetail> GetLicenseFeaturesInfo(List<pairFeatureInfo> _listFeatures);
        string GetEulaFilename();
        void GetInfoCurrentLicenses(string szFeatureQueryStatus, int iFeatureVersion, ref List<LicenseSummary> _listLicenses);
        void LaunchServerAssignemnts();
        bool IsNamedUserOnline();
        string GetNamedUser();
        void RefreshNamedUserConnection();
        long GetRemainingOfflineSeconds();
    }
}
