/*
 * Checks that LinksManagerViewModel reads Links.xml from the current directory into AllLinks and
 * filters Links by name. xUnit makes a new instance for each test, so each test gets its own empty
 * temporary folder as the current directory. Dispose restores the previous directory and deletes
 * the folder, so no test sees another's file.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Xunit;

namespace ixdeMex.Launcher.ViewModels.Tests
{
    public class LinksManagerViewModelTests : IDisposable
    {
        private readonly string _previousDirectory = Environment.CurrentDirectory;
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "launcher-links-" + Guid.NewGuid().ToString("N"));

        public LinksManagerViewModelTests()
        {
            Directory.CreateDirectory(_folder);
            // Links.xml is read from the current directory.
            Environment.CurrentDirectory = _folder;
        }

        public void Dispose()
        {
            Environment.CurrentDirectory = _previousDirectory;
            Directory.Delete(_folder, true);
        }

        [Fact]
        public async Task Loads_every_link_of_Links_xml_and_filters_them_by_name()
        {
            // The XML comment is expected to be skipped. The link with no Name attribute still
            // loads, with a null name.
            File.WriteAllText(Path.Combine(_folder, "Links.xml"),
                "<Links>" +
                "<!-- servers -->" +
                "<Link Name=\"Main Server\" Url=\"http://127.0.0.1/main\" />" +
                "<Link Name=\"Manual\" Url=\"http://127.0.0.1/manual\" />" +
                "<Link Url=\"http://127.0.0.1/nameless\" />" +
                "</Links>");

            var links = new LinksManagerViewModel(new TestSchedulers());
            await links.LoadLinksCommand.ExecuteAsync(null);

            Assert.Equal(new[] { "Main Server", "Manual", null }, links.AllLinks.Select(x => x.Name));
            Assert.Equal("http://127.0.0.1/manual", links.AllLinks[1].Url);
            Assert.Equal(3, links.Links.Count);
            Assert.True(links.ShowLinksSearch);

            // Upper-case "SERV" matches "Main Server" but neither "Manual" nor the nameless link.
            links.LinksSearch = "SERV";
            await Wait.Until(() => links.Links.Count == 1);
            Assert.Equal("Main Server", links.Links[0].Name);

            links.LinksSearch = "";
            await Wait.Until(() => links.Links.Count == 3);

            // A link without an address opens nothing.
            new LinkViewModel("No address", null).LaunchCommand.Execute(null);
        }

        [Fact]
        public async Task A_missing_Links_xml_leaves_the_list_empty()
        {
            // No Links.xml is written here, so loading reads from an empty folder.
            var links = new LinksManagerViewModel(new TestSchedulers());
            await links.LoadLinksCommand.ExecuteAsync(null);

            Assert.Empty(links.AllLinks);
            Assert.False(links.ShowLinksSearch);
        }
    }
}
