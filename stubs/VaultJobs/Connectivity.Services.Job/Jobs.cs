// Stand-in for the Vault client's job classes in Connectivity.Services.Job.dll: SyncPropertiesJob and
// UpdateRevisionBlockJob, built from the constructor arguments the project passes. Their handlers
// (the two JobHandler stand-ins) read them through IJob.Params.
using System.Collections.Generic;
using Autodesk.Connectivity.JobProcessor.Extensibility;

namespace Connectivity.Services.Job
{
    public class SyncPropertiesJob : IJob
    {
        public SyncPropertiesJob(string vault, long fileId, string fileName, bool queueOnly)
        {
            Params["Vault"] = vault; Params["FileId"] = fileId.ToString(); Params["FileName"] = fileName; Params["QueueOnly"] = queueOnly.ToString();
        }
        public IDictionary<string, string> Params { get; } = new Dictionary<string, string>();
    }

    public class UpdateRevisionBlockJob : IJob
    {
        public UpdateRevisionBlockJob(string vault, long fileId, bool updateView, string fileName)
        {
            Params["Vault"] = vault; Params["FileId"] = fileId.ToString(); Params["UpdateView"] = updateView.ToString(); Params["FileName"] = fileName;
        }
        public IDictionary<string, string> Params { get; } = new Dictionary<string, string>();
    }
}
