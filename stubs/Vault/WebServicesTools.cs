// Stand-in for the Vault web-service sign-in tools (Autodesk.Connectivity.WebServicesTools): credentials
// and the service manager, which sign in to the in-memory vault named by server and vault name.
using System;
using System.Linq;
using Autodesk.Connectivity.WebServices;
using VaultStandIn;

namespace Autodesk.Connectivity.WebServicesTools
{
    public class UserPasswordCredentials
    {
        public string ServerName { get; }
        public string VaultName { get; }
        public string UserName { get; }
        internal string Password { get; }

        public UserPasswordCredentials(string serverName, string vaultName, string userName, string password)
        {
            ServerName = serverName; VaultName = vaultName; UserName = userName; Password = password ?? "";
        }
    }

    public class WebServiceManager
    {
        internal StandInVault StandIn { get; }
        internal long UserId { get; }
        internal string Ticket { get; }

        /// <summary>Signs in; a wrong user name or password, or an unknown vault, throws.</summary>
        public WebServiceManager(UserPasswordCredentials credentials)
        {
            StandIn = StandInVault.Find(credentials.ServerName, credentials.VaultName);
            // A failed sign-in throws UnauthorizedAccessException in this stub, whereas the real
            // Vault client reports a rejected sign-in with VaultServiceErrorException, so catch
            // blocks written against this stub do not match a live server.
            var u = StandIn.Users.FirstOrDefault(x => StandInVault.Same(x.Name, credentials.UserName) && x.Password == credentials.Password && x.IsActive)
                ?? throw new UnauthorizedAccessException("Sign-in failed for " + credentials.UserName);
            UserId = u.Id;
            Ticket = Guid.NewGuid().ToString();
            StandIn.Tickets[Ticket] = u.Id;
            DocumentService = new DocumentService(StandIn, u.Id);
            DocumentServiceExtensions = new DocumentServiceExtensions(StandIn, u.Id);
            ItemService = new ItemService(StandIn, u.Id);
            ChangeOrderService = new ChangeOrderService(StandIn, u.Id);
            CustomEntityService = new CustomEntityService(StandIn, u.Id);
            PropertyService = new PropertyService(StandIn, u.Id);
            CategoryService = new CategoryService(StandIn, u.Id);
            AdminService = new AdminService(StandIn, u.Id);
            JobService = new JobService(StandIn, u.Id);
            RevisionService = new RevisionService(StandIn, u.Id);
        }

        public DocumentService DocumentService { get; }
        public DocumentServiceExtensions DocumentServiceExtensions { get; }
        public ItemService ItemService { get; }
        public ChangeOrderService ChangeOrderService { get; }
        public CustomEntityService CustomEntityService { get; }
        public PropertyService PropertyService { get; }
        public CategoryService CategoryService { get; }
        public AdminService AdminService { get; }
        public JobService JobService { get; }
        public RevisionService RevisionService { get; }
    }
}
