/*
 * Starts an external executable from the WPF launcher, hides the launcher's main window while the
 * child runs, and then either shuts the application down or shows the window again when the child
 * exits. Launch validates its inputs, moves itself onto the UI thread, then picks how to pass
 * credentials. For versions up to a fixed threshold it stores a Session, holding the credentials
 * and window geometry, through the session service and passes only the session ID. Otherwise it
 * builds an authenticate command line from the server settings. The child's Exited event is sent
 * back to the dispatcher, where HandleExplorerExit chooses between shutdown and RestoreApp.
 */
using ixdeMex.Launcher.Services;
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using System.Windows.Threading;
using ixdeMex.Framework.WPF.Controls;
using Application = System.Windows.Application;
using Window = ixdeMex.Framework.WPF.Controls.Window;
using Unity;

namespace ixdeMex.Launcher.Desktop
{
    public class LauncherService : ILauncherService
    {
        /// <summary>
        /// Used only on the older-version path of Launch, where a Session is stored before the
        /// process starts.
        /// </summary>
        private readonly ISessionService _SessionService;

        public LauncherService(ISessionService sessionService)
        {
            _SessionService = sessionService ?? throw new ArgumentNullException(nameof(sessionService));
        }

        /// <summary>
        /// Validation runs before the thread switch, so an off-UI-thread call with bad input throws
        /// on the caller's thread. A valid call is re-entered on the UI thread and validated a
        /// second time there.
        /// </summary>
        public void Launch(string exePath, string username, string passwordHash, Server server, Version version)
        {
            // Username and password hash are required only in Credentials mode; ActiveDirectoryCredentials passes
            // them as well but does not check them here.
            if (!File.Exists(exePath))
                throw new ArgumentException($"{exePath} does not exist", nameof(exePath));
            if (server.Authentication == GeoServer.GeoExplorerServerSelector.Types.CredentialsAuthenticationMode.Credentials && string.IsNullOrEmpty(username))
                throw new ArgumentException($"cannot be null or empty", nameof(username));
            if (server.Authentication == GeoServer.GeoExplorerServerSelector.Types.CredentialsAuthenticationMode.Credentials && string.IsNullOrEmpty(passwordHash))
                throw new ArgumentException($"cannot be null or empty", nameof(passwordHash));

            // use dispatcher to switch to the UI thread
            var dispatcher = Application.Current.Dispatcher;
            // Dispatcher.Invoke blocks the calling thread until the UI-thread run of Launch
            // finishes, and the return that follows keeps this call from starting a second
            // process.
            if (!dispatcher.CheckAccess())
            {
                dispatcher.Invoke(() => Launch(exePath, username, passwordHash, server, version));
                return;
            }

            var proc = new Process();
            proc.StartInfo.FileName = exePath;
            // Exited is raised only when EnableRaisingEvents is true, and that event is the only
            // route back to showing the hidden launcher window.
            proc.EnableRaisingEvents = true;
            // The child runs with its own folder as working directory, so relative paths inside it
            // resolve next to the executable.
            proc.StartInfo.WorkingDirectory = Path.GetDirectoryName(exePath);
            var win = GetWindow();

            if (version <= new Version(6, 7, 40, 22242))
            {
                // The Session snapshots the current window state and bounds along with the
                // credentials and version string; it is stored before Start and only its ID goes
                // into the arguments.
                var session = CreateNewSession(win, username, passwordHash, server, version.ToString());
                _SessionService.Create(session);
                proc.StartInfo.Arguments = $"sessionID:{session.ID}";
            }
            else
            {
                proc.StartInfo.Arguments = GetLaunchArguments(win, username, passwordHash, server);
            }

            EventHandler onExitHandler = null;
            // The handler is declared before it is assigned so the lambda can refer to itself and
            // unsubscribe. Exited is raised off the UI thread, so BeginInvoke queues the exit
            // handling on the dispatcher without blocking that thread.
            onExitHandler = (s, e) =>
            {
                proc.Exited -= onExitHandler;
                dispatcher.BeginInvoke((Action) (() => HandleExplorerExit(proc.ExitCode)));
            };
            // Subscribing before Start means an exit right after start is still observed.
            proc.Exited += onExitHandler;

            proc.Start();

            // This blocks the UI thread for 1.5 seconds, so the launcher stays visible while the
            // child starts before it is hidden and removed from the taskbar.
            Thread.Sleep(1500);
            win.Visibility = System.Windows.Visibility.Hidden;
            win.ShowInTaskbar = false;
        }

        /// <summary>
        /// For host srv, project 7, Credentials mode, user u1, hash h1 and no proxy, this yields:
        /// authenticate -h "srv" -p 7 -cu "u1" -cp "h1". String values go through QuoteArgument,
        /// while ProjectID and the relay GUID are appended unquoted.
        /// </summary>
        private string GetLaunchArguments(Window win, string username, string passwordHash, Server server)
        {
            var launchArguments = $"authenticate -h {QuoteArgument(server.Host)} -p {server.ProjectID}";

            // An authentication mode not listed here adds no authentication switch at all.
            switch (server.Authentication)
            {
                case GeoServer.GeoExplorerServerSelector.Types.CredentialsAuthenticationMode.Credentials:
                    launchArguments += " -cu " + QuoteArgument(username) + " -cp " + QuoteArgument(passwordHash);
                    break;
                case GeoServer.GeoExplorerServerSelector.Types.CredentialsAuthenticationMode.ActiveDirectory:
                    launchArguments += " -ad";
                    break;
                case GeoServer.GeoExplorerServerSelector.Types.CredentialsAuthenticationMode.ActiveDirectoryCredentials:
                    launchArguments += " -adc -cu " + QuoteArgument(username) + " -cp " + QuoteArgument(passwordHash);
                    break;
            }
            
            // In Disabled or any other proxy mode, no proxy switches are added.
            if (server.ProxyMode == ProxyMode.Socks5)
                launchArguments += $" -pm {server.ProxyMode} -ph {QuoteArgument(server.ProxyHost)} -pu {QuoteArgument(server.ProxyUsername)} -pp {QuoteArgument(server.ProxyPassword)}";
            else if (server.ProxyMode == ProxyMode.Relay)
                launchArguments += $" -pm {server.ProxyMode} -pg {server.ProxyProjectGUID}";
            
            return launchArguments;
        }

        /// <summary>
        /// Wraps a value in double quotes so it stays one argument under Windows command-line
        /// parsing, where backslashes are literal unless they come before a quote. A run of n
        /// backslashes before a quote becomes 2n+1, and a trailing run becomes 2n. So a"b becomes
        /// "a\"b" and C:\dir\ becomes "C:\dir\\". Null or empty input returns a bare pair of
        /// quotes, so the switch still gets an argument.
        /// </summary>
        private static string QuoteArgument(object value)
        {
            var text = value?.ToString();
            if (string.IsNullOrEmpty(text))
                return "\"\"";

            var builder = new StringBuilder("\"");
            var backslashes = 0;
            // Backslashes are counted rather than written until the next character shows whether
            // they come before a quote.
            foreach (var ch in text)
            {
                if (ch == '\\')
                {
                    backslashes++;
                    continue;
                }

                if (ch == '"')
                    builder.Append('\\', backslashes * 2 + 1);
                else
                    builder.Append('\\', backslashes);

                backslashes = 0;
                builder.Append(ch);
            }
            // The trailing run is doubled so the closing quote added next is not escaped by it.
            builder.Append('\\', backslashes * 2);
            builder.Append('"');
            return builder.ToString();
        }

        /// <summary>
        /// This runs on the UI thread through the Exited handler. Only CloseApplication ends the
        /// launcher; every other code, the two relaunch codes included, just brings the window
        /// back.
        /// </summary>
        protected void HandleExplorerExit(int exitCode)
        {
            switch (exitCode)
            {
                case (int)ExplorerExitCodes.CloseApplication:
                    Application.Current.Shutdown();
                    break;

                case (int)ExplorerExitCodes.RelaunchAndSwitchToActiveAuthentication:
                    //Switching to active authentication is not supported yet
                    RestoreApp();
                    break;

                case (int)ExplorerExitCodes.RelaunchAndSwitchToCredentialsAuthentication:
                    //Prompt the user for username + password to relaunch Explorer
                    RestoreApp();
                    break;

                default:
                    RestoreApp();
                    break;
            }

            return;
        }

        protected void RestoreApp()
        {
            var session = (Session)null;
            var win = GetWindow();

            if (session != null)
            {
                if (session.WindowState == WindowState.Maximized)
                {
                    win.IsFullscreen = false;

                    if (session.WindowLeft > 0)
                        win.Left = session.WindowLeft;

                    if (session.WindowTop > 0)
                        win.Top = session.WindowTop;

                    win.WindowState = System.Windows.WindowState.Maximized;
                }
                else
                {
                    win.Left = session.WindowLeft;
                    win.Top = session.WindowTop;
                    win.Width = session.WindowWidth;
                    win.Height = session.WindowHeight;

                    switch (session.WindowState)
                    {
                        case WindowState.Minimized:
                            win.IsFullscreen = false;
                            win.WindowState = System.Windows.WindowState.Minimized;
                            break;

                        case WindowState.Restored:
                            win.IsFullscreen = false;
                            win.WindowState = System.Windows.WindowState.Normal;
                            break;

                        case WindowState.Fullscreen:
                            win.IsFullscreen = true;
                            break;

                        default:
                            break;
                    }
                }
            }

            // These steps undo what Launch did after starting the process: the window becomes
            // visible, is listed in the taskbar again and is activated.
            win.Visibility = System.Windows.Visibility.Visible;
            win.ShowInTaskbar = true;
            win.IsActivated = true;
        }

        /// <summary>
        /// Fullscreen wins over the WPF state, and Maximized is the fallback for any WPF state
        /// other than Minimized or Normal.
        /// </summary>
        private WindowState GetWindowState(Window win)
        {
            var windowState = WindowState.Maximized;

            if (win.IsFullscreen)
                windowState = WindowState.Fullscreen;
            else if (win.WindowState == System.Windows.WindowState.Minimized)
                windowState = WindowState.Minimized;
            else if (win.WindowState == System.Windows.WindowState.Normal)
                windowState = WindowState.Restored;

            return windowState;
        }

        /// <summary>
        /// The session records the window's state and bounds as they are at launch, together with
        /// the credentials, server ID and project ID.
        /// </summary>
        protected Session CreateNewSession(Window win, string username, string passwordHash, Server server, string version)
        {
            var windowState = GetWindowState(win);

            return new Session()
            {
                Username = username,
                PasswordHash = passwordHash,
                ServerID = server.ID,
                Version = version,
                ProjectID = (int)server.ProjectID,
                WindowState = windowState,
                WindowLeft = win.Left,
                WindowTop = win.Top,
                WindowWidth = win.Width,
                WindowHeight = win.Height
            };
        }

        /// <summary>
        /// MainWindow is read on every call; the cast throws if the main window is not the
        /// framework Window type.
        /// </summary>
        private Window GetWindow() => (Window)Application.Current.MainWindow;
    }
}
