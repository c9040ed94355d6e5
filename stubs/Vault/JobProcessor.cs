// Stand-in for the Vault job processor extension API (Autodesk.Connectivity.JobProcessor.Extensibility): the
// services a job handler is given, the job and handler interfaces, and a services object for runs and tests.
using System.Collections.Generic;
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
    }
}
