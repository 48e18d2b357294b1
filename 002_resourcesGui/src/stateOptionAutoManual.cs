/*
 * Distinguishes automatic from manual selection, numbered zero and one.
 */
namespace resourcesGui
{
    public enum stateOptionAutoManual
    {
        state_auto = 0,
        state_manual = 1
    }
}
