// Stand-in for the Vault client's job handler in Connectivity.Explorer.JobHandlerSyncProperties.dll. The real one
// writes the file's vault properties into it; on the in-memory vault it checks the file out and back in, which
// leaves a new version of the file (comment "Properties synchronized"). A file that is not the latest version, or is
// checked out or locked, makes it throw.
using System;
using Autodesk.Connectivity.JobProcessor.Extensibility;
using Autodesk.Connectivity.WebServices;
using VaultStandIn;

namespace Connectivity.Explorer.JobHandler.SyncProperties
{
    public class ExtHandlerSyncPropertiesJobHandler : IJobHandler
    {
        public JobOutcome Execute(IJobProcessorServices context, IJob job)
        {
            var con = context.Connection;
            if (!string.Equals(job.Params["Vault"], con.Vault, StringComparison.OrdinalIgnoreCase))
                throw new InvalidOperationException("The job is for vault " + job.Params["Vault"] + ", not " + con.Vault);
            var docs = con.WebServiceManager.DocumentService;
            var file = docs.GetFileById(long.Parse(job.Params["FileId"]));
            if (docs.GetLatestFileByMasterId(file.MasterId).Id != file.Id) throw new InvalidOperationException(file.Name + " is not the latest version");
            var bytes = StandInVault.Of(con).GetFileContent(file.Id);
            docs.CheckoutFile(file.Id, CheckoutFileOptions.None, Environment.MachineName, file.Name, "", null);
            docs.CheckinUploadedFile(file.MasterId, "Properties synchronized", false, DateTime.Now, null, null, false, file.Name, file.FileClass, file.Hidden, new ByteArray { Bytes = bytes });
            return JobOutcome.Success;
        }
    }
}
