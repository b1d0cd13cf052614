/*
 * Builds a request for a smart search's result count, typed to the count response, from a smart
 * search ID and a results type name; the public constructor rejects IDs of zero or below.
 */
using System;
using ixdeMex.Framework.Comms;

namespace ixdeMex.GeoServer.Launcher.Comms {
    public class GetLauncherSmartSearchResultsCountRequest : Request<GetLauncherSmartSearchResultsCountResponse> {
        private GetLauncherSmartSearchResultsCountRequest() { }
        public GetLauncherSmartSearchResultsCountRequest(long smartSearchID, string resultsTypeName) {
            if (smartSearchID <= 0)
                throw new ArgumentOutOfRangeException(nameof(smartSearchID), $"must be greater than 0");

            SmartSearchID = smartSearchID;
            // resultsTypeName is not checked, so null or empty is stored as given.
            ResultsTypeName = resultsTypeName;
        }

        public long SmartSearchID { get; set; }
        public string ResultsTypeName { get; set; }
    }
}
