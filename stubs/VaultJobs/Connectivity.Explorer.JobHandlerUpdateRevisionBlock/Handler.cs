// Stand-in for the Vault client's job handler in Connectivity.Explorer.JobHandlerUpdateRevisionBlock.dll. The real one
// updates the revision block of the drawing; on the in-memory vault it checks the file out and back in, which
// leaves a new version of the file (comment "Revision block updated"). A file that is not the latest version, or is
// checked out or locked, makes it throw.
using Autodesk.Connectivity.JobProcessor.Extensibility;
using VaultStandIn;

namespace Connectivity.Explorer.JobHandlerUpdateRevisionBlock
{
    public class UpdateRevisionBlockJobHandler : IJobHandler
    {
        public JobOutcome Execute(IJobProcessorServices context, IJob job)
        {
            return StandInJobProcessorServices.CheckInNewVersion(context, job, "Revision block updated");
        }
    }
}
