// Stand-in part of Welvidex.Protection.Managed: usage analytics of the licence tools, handed on to
// 009 RallaFen's GrTelemetryEventsManager. Sent only with the user's consent (resourcesGui's
// DataCollection setting) and to the gateway the host program's appSettings name.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Threading;
using RallaFen;
using resourcesGui.WelvidexLicenseWizard;

namespace Welvidex.Protection.Managed
{
    public class RallaFenManagerCs
    {
        private readonly GrTelemetryEventsManager telemetry;
        private readonly string contract;
        private readonly int languageId;

        private RallaFenManagerCs(GrTelemetryEventsManager telemetry, string contract, int languageId)
        {
            this.telemetry = telemetry;
            this.contract = contract;
            this.languageId = languageId;
        }

        public static string GetLicenseUtilityAppName() => "LicenseUtility";

        /// <summary>Null without the user's consent or without a configured gateway.</summary>
        public static RallaFenManagerCs GetAnalytics(string applicationName, string contract, int languageId, string version)
        {
            var settings = ConfigurationManager.AppSettings;
            var gatewayUrl = settings["RallaFen.TelemetryGatewayUrl"];
            if (string.IsNullOrEmpty(gatewayUrl) || !LicenseWizardData.EnabledTracking)
            {
                return null;
            }
            var telemetry = new GrTelemetryEventsManager(settings["RallaFen.MeasurementId"] ?? string.Empty, settings["RallaFen.GA4ApiSecret"] ?? string.Empty, gatewayUrl,
                settings["RallaFen.GatewayApiKey"] ?? string.Empty, applicationName, version, false, Environment.MachineName);
            return new RallaFenManagerCs(telemetry, contract, languageId);
        }

        /// <summary>Hands the launch event to RallaFen, which sends it in the background; info, when given, goes with it.</summary>
        public void SendLaunchAppEvent(string info)
        {
            var launch = new LaunchAppEvent();
            launch.SetParameter("contract", contract);
            launch.SetParameter("language_id", languageId.ToString());
            if (!string.IsNullOrEmpty(info))
            {
                launch.SetParameter("info", info);
            }
            telemetry.SendEvent(launch);
        }

        private class LaunchAppEvent : ITelemetryEvent
        {
            private readonly Dictionary<string, string> parameters = new Dictionary<string, string>();
            private readonly int threadId = Thread.CurrentThread.ManagedThreadId;
            private DateTime engagementTime = DateTime.Now;

            public string GetName() => "launch_app";
            public Dictionary<string, string> GetParameters() => parameters;
            public void SetParameter(string key, string value) => parameters[key] = value;
            public bool IsLaunchAppEvent() => true;
            public bool IsCheckoutFeatureEvent() => false;
            public bool IsOngoingEvent(out string commandText) { commandText = null; return false; }
            public bool IsEndEvent(out string commandText) { commandText = null; return false; }
            public int GetThreadId() => threadId;
            public bool GetEngagementTime(out DateTime time) { time = engagementTime; return true; }
            public void SetEngagementTime(DateTime time) => engagementTime = time;
        }
    }
}
