// Stand-in for the Vault client's job handler in Connectivity.Explorer.JobHandlerSyncProperties.dll. The real one
// writes the file's vault properties into it; on the in-memory vault it checks the file out and back in, which
// leaves a new version of the file (comment "Properties synchronized"). A file that is not the latest version, or is
// checked out or locked, makes it throw.
using Autodesk.Connectivity.JobProcessor.Extensibility;
using VaultStandIn;

namespace Connectivity.Explorer.JobHandler.SyncProperties
{
    public class ExtHandlerSyncPropertiesJobHandler : IJobHandler
    {
        public JobOutcome Execute(IJobProcessorServices context, IJob job)
        {
            return StandInJobProcessorServices.CheckInNewVersion(context, job, "Properties synchronized");
        }
    }
}
