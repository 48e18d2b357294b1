namespace Welvidex.Updater.Core.Constants
{
    /// <summary>
    /// Segoe MDL2 Assets icon glyphs used across the application.
    /// These are Unicode characters from the Windows icon font that renders
    /// as scalable vector glyphs via FontIcon rather than rasterized bitmaps.
    /// </summary>
    public static class SegoeMdl2Icons
    {
        /// <summary>Package icon - box/container representation (E7B8)</summary>
        public const string Package = "\uE7B8";

        /// <summary>Application icon default - generic app representation (ECAA)</summary>
        public const string AppIconDefault = "\uECAA";

        /// <summary>Red eye - for tray mode only, no desktop icon (E7B3)</summary>
        public const string RedEye = "\uE7B3";

        /// <summary>Success checkmark - used for switches and success states (E73E)</summary>
        public const string CheckMark = "\uE73E";

        /// <summary>Chevron down - for dropdown expand indicators (E96E)</summary>
        public const string ChevronDownSmall = "\uE96E";

        /// <summary>Library/books - represents multiple installations or library (E8F1)</summary>
        public const string Library = "\uE8F1";

        /// <summary>Cancel/close - ultra-thin X for close buttons (E711)</summary>
        public const string Cancel = "\uE711";

        /// <summary>Download arrow with tray - for ready-to-install status (E896)</summary>
        public const string Download = "\uE896";

        /// <summary>Error circle - for error/fatal states (E783)</summary>
        public const string Error = "\uE783";

        /// <summary>Lightning bolt - for instant/quick actions (E945)</summary>
        public const string LightningBolt = "\uE945";

        /// <summary>Refresh circle - for retry/update actions (E72C)</summary>
        public const string Refresh = "\uE72C";

        /// <summary>Setting/gear - for settings and configuration (E713)</summary>
        public const string Setting = "\uE713";

        /// <summary>Shield with plane - for Autodesk products (E83D)</summary>
        public const string DefenderApp = "\uE83D";

        /// <summary>Warning triangle - for non-fatal warnings (E7BA)</summary>
        public const string Warning = "\uE7BA";

        /// <summary>Sync arrows - for update available/check status (E895)</summary>
        public const string Sync = "\uE895";

        /// <summary>Shield - for endpoint protection products (EA18)</summary>
        public const string Shield = "\uEA18";
    }
}
