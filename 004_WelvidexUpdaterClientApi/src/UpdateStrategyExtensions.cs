/*
 * Maps the public update strategy onto the core enum of the same name.
 */
namespace Welvidex.Updater.ClientApi
{
    internal static class UpdateStrategyExtensions
    {
        public static Core.Enums.UpdateStrategy ToCore(this ClientApi.UpdateStrategy strategy)
        {
            // Any value outside the four named members, such as an integer cast to the enum, falls
            // back to Major instead of throwing.
            return strategy switch
            {
                ClientApi.UpdateStrategy.Major => Core.Enums.UpdateStrategy.Major,
                ClientApi.UpdateStrategy.MajorMinor => Core.Enums.UpdateStrategy.MajorMinor,
                ClientApi.UpdateStrategy.MajorMinorPatch => Core.Enums.UpdateStrategy.MajorMinorPatch,
                ClientApi.UpdateStrategy.Latest => Core.Enums.UpdateStrategy.Latest,
                _ => Core.Enums.UpdateStrategy.Major,
            };
        }
    }
}
