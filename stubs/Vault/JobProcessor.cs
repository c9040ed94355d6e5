// Stand-in for the Vault job processor extension API (Autodesk.Connectivity.JobProcessor.Extensibility): the
// services a job handler is given, the job and handler interfaces, and a services object for runs and tests.
using System.Collections.Generic;
using Autodesk.Connectivity.JobProcessor.Extensibility;
using Autodesk.Connectivity.WebServices;
using Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections;

namespace Autodesk.Connectivity.JobProcessor.Extensibility
{
    public enum JobOutcome { Success, Failure }

    public interface IJobProcessorServices
    {
        Connection Connection { get; }
    }

    public interface IJob
    {
        IDictionary<string, string> Params { get; }
    }

    public interface IJobHandler
    {
        JobOutcome Execute(IJobProcessorServices context, IJob job);
    }
}

namespace VaultStandIn
{
    /// <summary>What the job processor hands a handler: its signed-in connection.</summary>
    public class StandInJobProcessorServices : Autodesk.Connectivity.JobProcessor.Extensibility.IJobProcessorServices
    {
        public StandInJobProcessorServices(Connection connection) { Connection = connection; }
        public Connection Connection { get; }

        /// <summary>
        /// What the two client job handler stand-ins do on the in-memory vault: the job's file, which must be
        /// the latest version and free, is checked out and back in with its bytes, leaving a new version with
        /// the given comment.
        /// </summary>
        public static JobOutcome CheckInNewVersion(IJobProcessorServices context, IJob job, string comment)
        {
            var con = context.Connection;
            if (!string.Equals(job.Params["Vault"], con.Vault, System.StringComparison.OrdinalIgnoreCase))
                throw new System.InvalidOperationException("The job is for vault " + job.Params["Vault"] + ", not " + con.Vault);
            var docs = con.WebServiceManager.DocumentService;
            var file = docs.GetFileById(long.Parse(job.Params["FileId"]));
            if (docs.GetLatestFileByMasterId(file.MasterId).Id != file.Id) throw new System.InvalidOperationException(file.Name + " is not the latest version");
            var bytes = StandInVault.Of(con).GetFileContent(file.Id);
            docs.CheckoutFile(file.Id, CheckoutFileOptions.None, System.Environment.MachineName, file.Name, "", null);
            docs.CheckinUploadedFile(file.MasterId, comment, false, System.DateTime.Now, null, null, false, file.Name, file.FileClass, file.Hidden, StandInVault.Of(con).Upload(bytes));
            return JobOutcome.Success;
        }
    }
}
