/*
 * Carries one integer count back as the reply to the smart search results count request.
 */
using ixdeMex.Framework.Comms;

namespace ixdeMex.GeoServer.Launcher.Comms {
    public class GetLauncherSmartSearchResultsCountResponse : Response {
        private GetLauncherSmartSearchResultsCountResponse() { }
        public GetLauncherSmartSearchResultsCountResponse(int count) {
            Count = count;
        }

        public int Count { get; set; }
    }
}
