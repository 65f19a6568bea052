// Stand-in for DirectInput's game-controller list (a Windows device API, used by 010_SetupWizard).
// No joystick is read here, so the list is empty.

namespace Dorsarix.Tools
{
    public static class DirectInput
    {
        /// <summary>
        /// The names of the attached joysticks.
        /// </summary>
        public static string[] GetJoystickArray() => new string[0];
    }
}
