/*
 * Tests the launcher's server list against a real server store in a temporary database. Saved
 * servers should appear sorted by name, with the default one selected and active, and the list
 * should filter by name or host as the search text changes. Each test builds the launcher through
 * CreateLauncher and runs LoadProjectsCommand first. It then uses Wait.Until for changes that
 * arrive from background threads. Servers saved after loading are expected to reach the list
 * without another load.
 */
using System.Linq;
using System.Threading.Tasks;
using ixdeMex.Framework.Core.Navigation;
using ixdeMex.Launcher.Services;
using Xunit;

namespace ixdeMex.Launcher.ViewModels.Tests
{
    public class LauncherViewModelTests
    {
        /// <summary>
        /// Builds a launcher whose page factory returns null for every page and whose launcher
        /// service throws, so these tests reach only the list. Each live connection the launcher
        /// asks for is a new OfflineProjectService that never reports anything.
        /// </summary>
        private static LauncherViewModel CreateLauncher(IServerService servers)
        {
            return new LauncherViewModel(servers,
                                         new PageFactory(_ => null),
                                         new NavigationRouter(),
                                         new NoLauncher(),
                                         () => new OfflineProjectService(),
                                         new TestSchedulers());
        }

        [Fact]
        public async Task Server_list_is_sorted_selects_the_default_and_filters_by_name_or_host()
        {
            using (var db = new TempDatabase())
            {
                await db.Servers.SaveServerAsync(new Server { Name = "Charlie", Host = "charlie.local" });
                await db.Servers.SaveServerAsync(new Server { Name = "Alpha", Host = "alpha.local" });
                await db.Servers.SaveServerAsync(new Server { Name = "Bravo", Host = "bravo.example:13020", Default = true });
                // Four servers are saved but three are expected in the list: the one with
                // Application set to Explorer is left out, though its name would sort first.
                await db.Servers.SaveServerAsync(new Server { Name = "Aardvark", Host = "x.local", Application = ApplicationSource.Explorer });

                var launcher = CreateLauncher(db.Servers);
                await launcher.LoadProjectsCommand.ExecuteAsync(null);

                // The list is bound off the test thread: wait for the selection, which follows the list.
                await Wait.Until(() => launcher.Projects.Count == 3 && launcher.SelectedProject != null);
                Assert.Equal(new[] { "Alpha", "Bravo", "Charlie" }, launcher.Projects.Select(x => x.Name));
                Assert.Equal("Bravo", launcher.SelectedProject.Name);
                Assert.True(launcher.SelectedProject.IsActive);

                // Upper-case "EXAMPLE" matches only Bravo's host, so the filter is expected to
                // ignore case and to search hosts as well as names.
                launcher.ProjectSearch = "EXAMPLE";
                await Wait.Until(() => launcher.Projects.Count == 1);
                Assert.Equal("Bravo", launcher.Projects[0].Name);

                launcher.ProjectSearch = "char";
                // Once Bravo is filtered out, the selection is expected to move to the one
                // remaining server.
                await Wait.Until(() => launcher.SelectedProject?.Name == "Charlie");
                Assert.Equal(new[] { "Charlie" }, launcher.Projects.Select(x => x.Name));
            }
        }

        [Fact]
        public async Task HasNoProjects_and_ShowSearch_follow_the_number_of_servers()
        {
            using (var db = new TempDatabase())
            {
                var launcher = CreateLauncher(db.Servers);
                await launcher.LoadProjectsCommand.ExecuteAsync(null);

                Assert.True(launcher.HasNoProjects);
                Assert.False(launcher.ShowSearch);

                // The nine servers go into the same store after loading, and the launcher is
                // expected to pick them up without LoadProjectsCommand running again.
                for (var i = 1; i <= 9; i++)
                {
                    await db.Servers.SaveServerAsync(new Server { Name = "Server " + i, Host = "host" + i });
                }

                await Wait.Until(() => launcher.Projects.Count == 9);
                Assert.False(launcher.HasNoProjects);
                Assert.True(launcher.ShowSearch);
            }
        }

        [Fact]
        public void Title_and_version_set_as_the_bootstrapper_sets_them_make_TitleVersion()
        {
            using (var db = new TempDatabase())
            {
                // Title and Version are set through IMainWindowViewModel, and the expected
                // TitleVersion joins them with one space.
                IMainWindowViewModel window = CreateLauncher(db.Servers);
                window.Title = "GeoExplorerLauncher";
                window.Version = "1.2.3.4";

                Assert.Equal("GeoExplorerLauncher 1.2.3.4", ((LauncherViewModel)window).TitleVersion);
            }
        }
    }
}
