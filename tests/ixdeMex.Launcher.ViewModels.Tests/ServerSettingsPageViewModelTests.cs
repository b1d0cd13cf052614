/*
 * Tests the server settings dialog: how the authentication and proxy choices show, hide and
 * validate fields, and the add and edit flows in which the page connects, lists a server's
 * projects and saves the chosen one. Live servers are ListingServerService doubles that answer
 * with fixed project summaries and record the Server they were asked with, which lets the tests
 * check the password hash that was sent. Saved servers go to a temporary database through the same
 * ServerService the launcher reads, so a save shows up in the launcher's list.
 */
using System.Linq;
using System.Threading.Tasks;
using ixdeMex.Framework.Comms;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;
using ixdeMex.Launcher.Services;
using Xunit;

namespace ixdeMex.Launcher.ViewModels.Tests
{
    public class ServerSettingsPageViewModelTests
    {
        /// <summary>
        /// These are fixed project summaries. The tests compare selected projects by ID, and the
        /// expected saved server name comes from Name.
        /// </summary>
        private static readonly LauncherProjectSummaryDTO North = new LauncherProjectSummaryDTO { ID = 7, Name = "Dam North" };
        private static readonly LauncherProjectSummaryDTO South = new LauncherProjectSummaryDTO { ID = 9, Name = "Dam South" };

        /// <summary>
        /// Answers every page request with a new settings page that shares the launcher's server
        /// store, so a page saves into the list the launcher shows. Projects are loaded before it
        /// returns.
        /// </summary>
        private static async Task<LauncherViewModel> OpenLauncherAsync(IServerService servers, ILiveServerService liveServers)
        {
            var launcher = new LauncherViewModel(servers,
                                                 new PageFactory(_ => new ServerSettingsPageViewModel(servers, liveServers)),
                                                 new LoadableNavigationRouter(new NavigationRouter()),
                                                 new NoLauncher(),
                                                 () => new OfflineProjectService(),
                                                 new TestSchedulers());
            await launcher.LoadProjectsCommand.ExecuteAsync(null);
            return launcher;
        }

        private static async Task<ServerSettingsPageViewModel> OpenNewServerPageAsync(IServerService servers)
        {
            var page = new ServerSettingsPageViewModel(servers, new ListingServerService(North));
            // Routing with no arguments opens the page for a new server, which the default-mode
            // checks rely on. Only North is offered.
            await new LoadableNavigationRouter(new NavigationRouter()).RouteAsync(page, new object[0]);
            return page;
        }

        private static string[] CommandTitles(ServerSettingsPageViewModel page) => page.Commands.Select(x => x.Title).ToArray();

        [Fact]
        public async Task Authentication_mode_decides_whether_username_and_password_apply()
        {
            using (var db = new TempDatabase())
            {
                var page = await OpenNewServerPageAsync(db.Servers);

                // A new server signs in with credentials it saves.
                Assert.Equal(CredentialsAuthenticationMode.Credentials, page.Authentication.SelectedValue);
                Assert.True(page.ShowCredentials);
                Assert.True(page.HasCredentials);

                // Plain Active Directory hides the credential fields. The mode that combines
                // Active Directory with credentials shows them again.
                page.Authentication.SelectedValue = CredentialsAuthenticationMode.ActiveDirectory;
                Assert.False(page.ShowCredentials);

                page.Authentication.SelectedValue = CredentialsAuthenticationMode.ActiveDirectoryCredentials;
                Assert.True(page.ShowCredentials);

                // Turning Credentials off is expected to clear HasCredentials.
                page.Credentials.SelectedValue = false;
                Assert.False(page.HasCredentials);
            }
        }

        [Fact]
        public async Task Proxy_mode_decides_which_proxy_fields_are_shown_and_required()
        {
            using (var db = new TempDatabase())
            {
                var page = await OpenNewServerPageAsync(db.Servers);

                Assert.Equal(ProxyMode.Disabled, page.ProxyConnectionMode.SelectedValue);
                Assert.False(page.IsProxySocks5);
                Assert.False(page.IsProxyRelay);
                Assert.True(page.IsProxyValid);

                page.ProxyConnectionMode.SelectedValue = ProxyMode.Socks5;
                Assert.True(page.IsProxySocks5);
                Assert.False(page.IsProxyRelay);
                page.ProxyHost = "127.0.0.1:1080";
                page.ProxyUsername = "proxyuser";
                // With SOCKS5, a username without a password is invalid. Adding the password makes
                // the proxy valid again.
                Assert.False(page.IsProxyValid);
                page.ProxyPassword = "proxypass";
                Assert.True(page.IsProxyValid);

                page.ProxyConnectionMode.SelectedValue = ProxyMode.Relay;
                Assert.False(page.IsProxySocks5);
                Assert.True(page.IsProxyRelay);
                // Relay keeps the SOCKS5 values that were typed, yet it stays invalid until a
                // project GUID is set.
                Assert.False(page.IsProxyValid);
                page.ProxyProjectGUID = "5f0c8a62-5c1e-4f55-9d4f-1b9a3e3c2a10";
                Assert.True(page.IsProxyValid);
            }
        }

        [Fact]
        public async Task Add_server_connects_lists_projects_and_saves_the_chosen_one_into_the_launcher_list()
        {
            using (var db = new TempDatabase())
            {
                var liveServers = new ListingServerService(North, South);
                var launcher = await OpenLauncherAsync(db.Servers, liveServers);

                await launcher.AddProjectCommand.ExecuteAsync(null);
                var page = Assert.IsType<ServerSettingsPageViewModel>(launcher.Dialog);
                await Wait.Until(() => page.IsLoaded);
                // Before connecting, only Cancel and Connect are offered. After a successful
                // Connect, Back and Save are added and the first listed project is selected.
                Assert.Equal(new[] { "Cancel", "Connect" }, CommandTitles(page));

                page.Host = "127.0.0.1:13020";
                page.Username = "ann";
                page.Password = "secret";
                await page.ConnectCommand.ExecuteAsync(null);

                // Credentials mode sends the password's hash, never the password.
                Assert.Equal(Hashing.HashPassword("secret"), liveServers.AskedWith.DefaultPasswordHash);
                Assert.True(page.CanSetProjects);
                Assert.Equal(new[] { "Back", "Cancel", "Save" }, CommandTitles(page));
                Assert.Equal(North.ID, page.SelectedProject.ID);

                // Back returns to the connect step. Connecting again lists the projects once more
                // so another one can be chosen.
                await page.BackCommand.ExecuteAsync(null);
                Assert.Equal(new[] { "Cancel", "Connect" }, CommandTitles(page));
                await page.ConnectCommand.ExecuteAsync(null);

                page.SelectedProject = page.Projects.Single(x => x.ID == South.ID);
                await page.SaveCommand.ExecuteAsync(null);

                // Saving closes the dialog and adds one server to the launcher list. It is named
                // after the chosen project and keeps the typed host.
                await Wait.Until(() => launcher.SelectedProject?.Name == "Dam South");
                Assert.Single(launcher.Projects);
                Assert.Equal("127.0.0.1:13020", launcher.SelectedProject.Host);
                Assert.Null(launcher.Dialog);
            }
        }

        [Fact]
        public async Task Edit_server_keeps_the_stored_hash_until_a_new_password_is_typed()
        {
            using (var db = new TempDatabase())
            {
                // This stored server holds only a password hash, and its project is North.
                await db.Servers.SaveServerAsync(new Server
                {
                    Name = "Dam North",
                    Host = "127.0.0.1",
                    DefaultUsername = "ann",
                    DefaultPasswordHash = "stored-hash",
                    ProjectID = North.ID
                });
                var liveServers = new ListingServerService(North, South);
                var launcher = await OpenLauncherAsync(db.Servers, liveServers);
                await Wait.Until(() => launcher.Projects.Count == 1);

                await launcher.Projects[0].EditCommand.ExecuteAsync(null);
                var page = Assert.IsType<ServerSettingsPageViewModel>(launcher.Dialog);
                await Wait.Until(() => page.IsLoaded);
                Assert.Equal("ann", page.Username);
                // Editing fills HashedPassword with the stored hash. Connect then sends that hash
                // unchanged while no password is typed.
                Assert.Equal("stored-hash", page.HashedPassword);

                await page.ConnectCommand.ExecuteAsync(null);
                Assert.Equal("stored-hash", liveServers.AskedWith.DefaultPasswordHash);
                // The stored ProjectID decides which listed project is selected after connecting.
                Assert.Equal(North.ID, page.SelectedProject.ID);

                // Typing a password makes the next Connect send the hash of the new text instead
                // of the stored hash.
                page.Password = "new secret";
                await page.ConnectCommand.ExecuteAsync(null);
                Assert.Equal(Hashing.HashPassword("new secret"), liveServers.AskedWith.DefaultPasswordHash);

                await page.SaveCommand.ExecuteAsync(null);

                // Saving updates the existing row: the store holds the new hash and the launcher
                // still lists one server.
                var saved = await db.Servers.GetServerAsync(launcher.Projects[0].ID);
                Assert.Equal(Hashing.HashPassword("new secret"), saved.DefaultPasswordHash);
                Assert.Single(launcher.Projects);
            }
        }
    }
}
