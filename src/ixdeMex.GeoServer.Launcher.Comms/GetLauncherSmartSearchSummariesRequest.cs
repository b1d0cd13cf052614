/*
 * Builds a request for one project's smart search summaries, typed to the summaries response; the
 * public constructor rejects a project ID of zero or below.
 */
using System;
using ixdeMex.Framework.Comms;

namespace ixdeMex.GeoServer.Launcher.Comms {
    public class GetLauncherSmartSearchSummariesRequest : Request<GetLauncherSmartSearchSummariesResponse> {
        private GetLauncherSmartSearchSummariesRequest() { }
        public GetLauncherSmartSearchSummariesRequest(long projectID) {
            if (projectID <= 0)
                throw new ArgumentOutOfRangeException(nameof(projectID), $"must be greater than 0");

            ProjectID = projectID;
        }

        /// <summary>
        /// The public setter skips the constructor's check, so a value of 0 or below can still be
        /// assigned.
        /// </summary>
        public long ProjectID { get; set; }
    }
}
