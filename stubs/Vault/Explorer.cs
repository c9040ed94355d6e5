// Stand-in for the Vault Explorer extension API (Autodesk.Connectivity.Explorer.Extensibility and
// .ExtensibilityTools) apart from the plug-in start interface (ExplorerExtension.cs): the application and
// contexts a plug-in is handed, selection types, command-site locations and the explorer util, which writes
// file property values to the in-memory vault as a new file version.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Connectivity.Explorer.Extensibility;
using Autodesk.Connectivity.WebServices;
using Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections;
using VaultStandIn;

namespace Autodesk.Connectivity.Explorer.Extensibility
{
    public interface IApplication
    {
        Connection Connection { get; }
    }

    /// <summary>What a command is run in; the project only keeps it.</summary>
    public interface ICommandContext { }

    public interface IDetailTabContext
    {
        /// <summary>Redisplays the tab after its entity changed.</summary>
        void Refresh();
    }

    /// <summary>The kind of a selected entity; compares by entity class id.</summary>
    public sealed class SelectionTypeId
    {
        SelectionTypeId(string entityClassId) { EntityClassId = entityClassId; }
        public string EntityClassId { get; }

        public static SelectionTypeId File { get; } = new SelectionTypeId("FILE");
        public static SelectionTypeId Folder { get; } = new SelectionTypeId("FLDR");
        public static SelectionTypeId ChangeOrder { get; } = new SelectionTypeId("CO");
        public static SelectionTypeId Item { get; } = new SelectionTypeId("ITEM");

        public static bool operator ==(SelectionTypeId a, SelectionTypeId b) => a?.EntityClassId == b?.EntityClassId;
        public static bool operator !=(SelectionTypeId a, SelectionTypeId b) => !(a == b);
        public override bool Equals(object obj) => obj is SelectionTypeId s && s == this;
        public override int GetHashCode() => EntityClassId.GetHashCode();
        public override string ToString() => EntityClassId;
    }

    public enum CommandSiteLocation { FileContextMenu, FolderContextMenu, ItemContextMenu, ChangeOrderContextMenu, ToolsMenu }
}

namespace Autodesk.Connectivity.Explorer.ExtensibilityTools
{
    public interface IExplorerUtil
    {
        /// <summary>Writes the values as a new version of the file's master.</summary>
        void UpdateFileProperties(File file, Dictionary<PropDef, object> properties);
    }

    public static class ExplorerLoader
    {
        /// <summary>A util for a signed-in session, found by server, vault, user and ticket.</summary>
        public static IExplorerUtil LoadExplorerUtil(string server, string vault, long userId, string ticket)
        {
            var v = StandInVault.Find(server, vault);
            if (!v.Tickets.TryGetValue(ticket ?? "", out var u) || u != userId) throw new UnauthorizedAccessException("Not signed in");
            return new ExplorerUtil(v);
        }

        public static IExplorerUtil GetExplorerUtil(IApplication application) => new ExplorerUtil(StandInVault.Of(application.Connection));

        class ExplorerUtil : IExplorerUtil
        {
            readonly StandInVault v;
            public ExplorerUtil(StandInVault vault) { v = vault; }

            public void UpdateFileProperties(File file, Dictionary<PropDef, object> properties)
            {
                var latest = v.Latest(v.FileById(file.Id).MasterId);
                if (latest.CheckedOut) throw new InvalidOperationException(latest.Name + " is checked out");
                v.NewVersion(latest.MasterId, "Properties updated", n =>
                    v.SetValues("FILE", n.Id, properties.Select(p => new PropInstParam { PropDefId = p.Key.Id, Val = p.Value }).ToArray()));
            }
        }
    }
}
