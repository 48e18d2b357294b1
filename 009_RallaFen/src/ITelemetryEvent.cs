using System;
using System.Collections.Generic;

namespace RallaFen
{
    /// <summary>
    /// An event handed to GrTelemetryEventsManager by the calling application, which decides its
    /// name, its parameters and its kind (launch, checkout, start or end of a command).
    /// </summary>
    public interface ITelemetryEvent
    {
        string GetName();

        Dictionary<string, string> GetParameters();

        void SetParameter(string key, string value);

        bool IsLaunchAppEvent();

        bool IsCheckoutFeatureEvent();

        /// <summary>
        /// True for the start event of a command; commandText names the command, and the end event
        /// that carries the same text on the same thread closes it.
        /// </summary>
        bool IsOngoingEvent(out string commandText);

        bool IsEndEvent(out string commandText);

        int GetThreadId();

        bool GetEngagementTime(out DateTime engagementTime);

        void SetEngagementTime(DateTime engagementTime);
    }
}
