using ixdeMex.Launcher.Services;

namespace ixdeMex.Launcher.Desktop
{
    /// <summary>
    /// Exit codes of the explorer that LauncherService reacts to. CloseApplication is the explorer's
    /// normal exit (ExitCodes.Default); the relaunch codes follow the last of ExitCodes.
    /// </summary>
    public enum ExplorerExitCodes
    {
        CloseApplication = ExitCodes.Default,
        RelaunchAndSwitchToActiveAuthentication = ExitCodes.Exception + 1,
        RelaunchAndSwitchToCredentialsAuthentication = ExitCodes.Exception + 2
    }
}
