// Stand-in for the GeoServer (another program, not in this repository): answers 007's launcher requests
// (GetResponse) from the stand-in's data file.
using System;
using System.Linq;
using ixdeMex.Framework.Comms;
using ixdeMex.GeoServer.GeoExplorerServerSelector.Types;
using ixdeMex.GeoServer.Launcher.Comms;

namespace GeoServer
{
    public class GeoServerRequests
    {
        private readonly GeoServerData _data;

        public GeoServerRequests(GeoServerData data)
        {
            _data = data ?? throw new ArgumentNullException(nameof(data));
        }

        /// <summary>The router of the stand-in's CALVIZORequestResponseServer; a failure travels in the response's Exception.</summary>
        public IResponse Route(IRequest request)
        {
            try
            {
                switch (request)
                {
                    case GetLauncherSmartSearchSummariesRequest summaries:
                        return GetSummaries(summaries);
                    case GetLauncherSmartSearchResultsCountRequest count:
                        return GetResultsCount(count);
                    default:
                        throw new RequestHandlerNotRegisteredException(request.GetType());
                }
            }
            catch (Exception ex)
            {
                var response = (IResponse)Activator.CreateInstance(request.GetResponseType(), true);
                response.Exception = new CommsException(ex);
                return response;
            }
        }

        private GetLauncherSmartSearchSummariesResponse GetSummaries(GetLauncherSmartSearchSummariesRequest request)
        {
            var project = _data.Projects.FirstOrDefault(x => x.ID == request.ProjectID)
                          ?? throw new ArgumentException($"Project {request.ProjectID} does not exist.");
            return new GetLauncherSmartSearchSummariesResponse(
                project.SmartSearches.Select(x => new LauncherSmartSearchSummaryDTO { ID = x.ID, Name = x.Name }).ToList());
        }

        private GetLauncherSmartSearchResultsCountResponse GetResultsCount(GetLauncherSmartSearchResultsCountRequest request)
        {
            var search = _data.Projects.SelectMany(x => x.SmartSearches).FirstOrDefault(x => x.ID == request.SmartSearchID)
                         ?? throw new ArgumentException($"Smart search {request.SmartSearchID} does not exist.");
            return new GetLauncherSmartSearchResultsCountResponse(
                search.Results.Count(x => string.Equals(x.Type, request.ResultsTypeName, StringComparison.OrdinalIgnoreCase)));
        }
    }
}
