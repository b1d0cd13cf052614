/*
 * Carries a list of launcher smart search summaries back as the reply to the summaries request;
 * the public constructor rejects a null list but accepts an empty one.
 */
using System;
using System.Collections.Generic;
using ixdeMex.Framework.Comms;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;

namespace ixdeMex.GeoServer.Launcher.Comms {
    public class GetLauncherSmartSearchSummariesResponse : Response {
        private GetLauncherSmartSearchSummariesResponse() { }
        public GetLauncherSmartSearchSummariesResponse(List<LauncherSmartSearchSummaryDTO> summaries) {
            if (summaries == null)
                throw new ArgumentNullException(nameof(summaries));

            // The caller's list is stored by reference, so later changes to it show through
            // Summaries.
            Summaries = summaries;
        }

        public List<LauncherSmartSearchSummaryDTO> Summaries { get; set; }
    }
}
