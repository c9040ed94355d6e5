// Stand-in for the Vault client framework (Autodesk.DataManagement.Client.Framework: Currency, Vault.Currency.*,
// Vault.Settings, Vault.Results): the connection and its managers, the framework entities, file acquisition
// and the framework property definitions, all working on the in-memory vault (StandInVault.cs).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Autodesk.Connectivity.WebServicesTools;
using Autodesk.DataManagement.Client.Framework.Currency;
using Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections;
using Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities;
using Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties;
using Autodesk.DataManagement.Client.Framework.Vault.Results;
using Autodesk.DataManagement.Client.Framework.Vault.Settings;
using VaultStandIn;
using WS = Autodesk.Connectivity.WebServices;

namespace Autodesk.DataManagement.Client.Framework.Currency
{
    public class FolderPathAbsolute
    {
        public FolderPathAbsolute(string path) { FullPath = path; }
        public string FullPath { get; }
    }

    public class FilePathAbsolute
    {
        public FilePathAbsolute(string path) { FullPath = path; }
        public string FullPath { get; }
    }
}

namespace Autodesk.DataManagement.Client.Framework.Vault.Currency
{
    public enum VersionGatheringOption { Latest, Actual, Revision }
}

namespace Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections
{
    public enum AuthenticationFlags { Standard, ReadOnly }

    public class Connection
    {
        public Connection(WebServiceManager webServiceManager, string vaultName, long userId, string serverName, AuthenticationFlags authFlags)
        {
            if (!StandInVault.Same(webServiceManager.StandIn.Name, vaultName)) throw new ArgumentException("The service manager is not signed in to " + vaultName);
            WebServiceManager = webServiceManager; Vault = vaultName; UserID = userId; Server = serverName; AuthenticationFlags = authFlags;
            WorkingFoldersManager = new WorkingFoldersManager(this);
            FileManager = new FileManager(this);
            FolderManager = new FolderManager(this);
            PropertyManager = new PropertyManager(this);
        }

        internal StandInVault V => WebServiceManager.StandIn;
        public WebServiceManager WebServiceManager { get; }
        public string Vault { get; }
        public string Server { get; }
        public long UserID { get; }
        /// <summary>ReadOnly for a read-only sign-in.</summary>
        public AuthenticationFlags AuthenticationFlags { get; }
        public string Ticket => WebServiceManager.Ticket;
        public string UserName => V.Users.First(u => u.Id == UserID).Name;
        public WorkingFoldersManager WorkingFoldersManager { get; }
        public FileManager FileManager { get; }
        public FolderManager FolderManager { get; }
        public PropertyManager PropertyManager { get; }
    }

    /// <summary>Maps "$/A/B" onto the vault's WorkingRoot, e.g. WorkingRoot/A/B.</summary>
    public class WorkingFoldersManager
    {
        readonly Connection con;
        internal WorkingFoldersManager(Connection c) { con = c; }

        public FolderPathAbsolute GetWorkingFolder(string vaultFolderPath)
        {
            var root = con.V.WorkingRoot ?? throw new InvalidOperationException("The run has set no working folder (StandInVault.WorkingRoot)");
            var parts = vaultFolderPath.Replace('\\', '/').Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            if (parts.Length == 0 || parts[0] != "$") throw new ArgumentException("Not a vault path: " + vaultFolderPath);
            return new FolderPathAbsolute(Path.Combine(new[] { root }.Concat(parts.Skip(1)).ToArray()));
        }
    }

    public class FolderManager
    {
        readonly Connection con;
        internal FolderManager(Connection c) { con = c; }
        public Entities.Folder RootFolder => new Entities.Folder(con, con.WebServiceManager.DocumentService.GetFolderById(1));
    }

    public class FileManager
    {
        readonly Connection con;
        internal FileManager(Connection c) { con = c; }

        /// <summary>Adds the local file to the folder as a new file (version 1).</summary>
        public FileIteration AddFile(Entities.Folder parent, string comment, WS.FileAssocParam[] associations, object bom,
            WS.FileClassification fileClassification, bool hidden, FilePathAbsolute filePath)
        {
            // The bom argument is ignored, and only Dependency associations are recorded below.
            // Attachment associations are dropped here, whereas the framework's AddFile also
            // records them as attachments.
            var r = con.V.CreateFile(parent.EntityIterationId, Path.GetFileName(filePath.FullPath), System.IO.File.ReadAllBytes(filePath.FullPath), fileClassification, hidden, comment);
            foreach (var a in (associations ?? new WS.FileAssocParam[0]).Where(a => a.Typ == WS.AssociationType.Dependency))
                con.V.Deps.Add(new AssocRec { Par = r.Id, Cld = a.CldFileId });
            return new FileIteration(con, con.V.ToFile(r));
        }

        /// <summary>Uploads the local file to the filestore and checks its ticket in as the next version of the checked-out file.</summary>
        public FileIteration CheckinFile(FileIteration fileIteration, string comment, bool keepCheckedOut, WS.FileAssocParam[] associations, object bom,
            bool copyBom, string newFileName, WS.FileClassification fileClassification, bool hidden, FilePathAbsolute filePath)
        {
            var ticket = con.V.Upload(System.IO.File.ReadAllBytes(filePath.FullPath));
            return new FileIteration(con, con.WebServiceManager.DocumentService.CheckinUploadedFile(fileIteration.EntityMasterId, comment, keepCheckedOut,
                System.IO.File.GetLastWriteTime(filePath.FullPath), associations, bom, copyBom, newFileName, fileClassification, hidden, ticket));
        }

        /// <summary>Writes each added file, and what the relationship settings gather, to LocalPath or its working folder.</summary>
        public AcquireFilesResults AcquireFiles(AcquireFilesSettings settings)
        {
            var v = con.V;
            var rel = settings.OptionsRelationshipGathering.FileRelationshipSettings;
            var picked = new List<Tuple<FileRec, AcquireFilesSettings.AcquisitionOption>>();
            var seen = new HashSet<long>();

            FileRec Version(FileRec f)
            {
                // Only Actual keeps the given version. Revision falls through to the same
                // latest-or-released choice as Latest, so no revision-based selection is made,
                // unlike in the framework.
                if (rel.VersionGatheringOption == VersionGatheringOption.Actual) return f;
                var versions = v.Files.Values.Where(x => x.MasterId == f.MasterId && !x.Deleted).OrderBy(x => x.VerNum).ToList();
                if (rel.ReleaseBiased)
                {
                    var released = versions.LastOrDefault(x => x.StateId != 0 && v.StateById(x.StateId).Released);
                    if (released != null) return released;
                }
                return versions.Last();
            }
            bool InLibrary(FileRec f)
            {
                for (var fo = v.FolderById(f.FolderId); ; fo = v.FolderById(fo.ParId)) { if (fo.IsLib) return true; if (fo.Id == 1) return false; }
            }
            void Gather(FileRec f, AcquireFilesSettings.AcquisitionOption opt, bool top, bool down, bool up)
            {
                f = Version(f);
                if (!seen.Add(f.MasterId)) return;
                picked.Add(Tuple.Create(f, opt));
                if (rel.IncludeChildren && (top || down))
                    foreach (var a in v.Deps.Where(a => a.Par == f.Id).ToList())
                        if (v.Files.TryGetValue(a.Cld, out var c) && !c.Deleted && (rel.IncludeLibraryContents || !InLibrary(c)))
                            Gather(c, settings.DefaultAcquisitionOption, false, rel.RecurseChildren, false);
                if (rel.IncludeParents && (top || up))
                    foreach (var p in v.LatestFiles().Where(p => v.Deps.Any(a => a.Par == p.Id && v.Files[a.Cld].MasterId == f.MasterId)).ToList())
                        Gather(p, settings.DefaultAcquisitionOption, false, false, rel.RecurseParents);
                if (rel.IncludeRelatedDocumentation && top)
                    foreach (var a in v.Attachments.Where(a => a.Par == f.Id).ToList())
                        if (!v.Files[a.Cld].Deleted) Gather(v.Files[a.Cld], settings.DefaultAcquisitionOption, false, false, false);
            }
            foreach (var e in settings.ToAcquire) Gather(v.FileById(e.Item1.EntityIterationId), e.Item2, true, false, false);

            var results = new List<FileAcquisitionResult>();
            foreach (var p in picked)
            {
                var f = p.Item1;
                var folder = settings.LocalPath?.FullPath ?? con.WorkingFoldersManager.GetWorkingFolder(v.FolderPath(v.FolderById(f.FolderId))).FullPath;
                var target = new FilePathAbsolute(Path.Combine(folder, f.Name));
                var res = new FileAcquisitionResult { File = new FileIteration(con, v.ToFile(f)), LocalPath = target, Status = FileAcquisitionResult.AcquisitionStatus.Success };
                try
                {
                    if (p.Item2 == AcquireFilesSettings.AcquisitionOption.Checkout)
                        res.File = new FileIteration(con, con.WebServiceManager.DocumentService.CheckoutFile(f.Id, WS.CheckoutFileOptions.None, Environment.MachineName, target.FullPath, "", null));
                    var exists = System.IO.File.Exists(target.FullPath);
                    var write = !exists
                        || settings.OptionsResolution.OverwriteOption == AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.ForceOverwriteAll
                        || (settings.OptionsResolution.OverwriteOption == AcquireFilesSettings.AcquireFileResolutionOptions.OverwriteOptions.IfModified
                            && !System.IO.File.ReadAllBytes(target.FullPath).SequenceEqual(f.Bytes));
                    if (write)
                    {
                        Directory.CreateDirectory(folder);
                        if (exists) System.IO.File.SetAttributes(target.FullPath, FileAttributes.Normal);
                        System.IO.File.WriteAllBytes(target.FullPath, f.Bytes);
                    }
                }
                catch (Exception ex) { res.Status = FileAcquisitionResult.AcquisitionStatus.Failure; res.Exception = ex; }
                results.Add(res);
            }
            return new AcquireFilesResults(results);
        }
    }

    /// <summary>The framework definitions: "EntityIcon", "File!VaultStatus" and each vault definition by system name.</summary>
    public class PropertyManager
    {
        readonly Connection con;
        internal PropertyManager(Connection c) { con = c; }

        public PropertyDefinitionDictionary GetPropertyDefinitions(string entityClassId, object entity, PropertyDefinitionFilter filter)
        {
            var d = new PropertyDefinitionDictionary();
            d.Add(new PropertyDefinition("EntityIcon", "Entity Icon", 0));
            d.Add(new PropertyDefinition("File!VaultStatus", "Vault Status", 0));
            // Neither filter nor entity is read, so every vault definition of the class is listed
            // whatever the filter, where the framework's IncludeUserDefined and IncludeSystem
            // narrow the list.
            foreach (var p in con.V.PropDefs.Where(p => entityClassId == null || p.Classes.Any(c => StandInVault.Same(c, entityClassId))))
                d.Add(new PropertyDefinition(p.SysName, p.DispName, p.Id));
            return d;
        }

        public object GetPropertyValue(IEntity entity, PropertyDefinition propertyDefinition, object settings)
        {
            var v = con.V;
            var e = (EntityBase)entity;
            switch (propertyDefinition.SystemName)
            {
                case "EntityIcon":
                    string tag = e.ClassId;
                    if (e is FileIteration fi) tag = fi.FileClassification + Path.GetExtension(fi.EntityName);
                    return new ImageInfo(tag);
                case "File!VaultStatus":
                    var f = v.FileById(e.EntityIterationId);
                    var latest = v.Latest(f.MasterId);
                    string status = latest.CheckedOut ? "CheckedOut" : f.Locked ? "Locked" : latest.Id != f.Id ? "Outdated"
                        : f.StateId != 0 && v.StateById(f.StateId).Released ? "Released" : "UpToDate";
                    return new EntityStatusImageInfo(status);
            }
            return v.ReadValue(e.ClassId, e.EntityIterationId, v.PropDefById(propertyDefinition.WsId), out _);
        }

        public PropertyValues GetPropertyValues(IEnumerable<IEntity> entities, IEnumerable<object> propertyDefinitions, object settings)
        {
            var values = new PropertyValues();
            foreach (var e in entities)
                foreach (PropertyDefinition d in propertyDefinitions)
                    values.Set(e, d, GetPropertyValue(e, d, settings));
            return values;
        }
    }
}

namespace Autodesk.DataManagement.Client.Framework.Vault.Currency.Entities
{
    public interface IEntity
    {
        long EntityIterationId { get; }
        long EntityMasterId { get; }
        string EntityName { get; }
    }

    public abstract class EntityBase : IEntity
    {
        internal EntityBase(Connection con, string classId, long id, long masterId, string name)
        {
            Connection = con; ClassId = classId; EntityIterationId = id; EntityMasterId = masterId; EntityName = name;
        }
        internal Connection Connection { get; }
        internal string ClassId { get; }
        public long EntityIterationId { get; }
        public long EntityMasterId { get; }
        public string EntityName { get; }
    }

    public class FileIteration : EntityBase
    {
        readonly WS.File file;
        public FileIteration(Connection con, WS.File file) : base(con, "FILE", file.Id, file.MasterId, file.Name) { this.file = file; }
        public WS.FileClassification FileClassification => file.FileClass;
        public static implicit operator WS.File(FileIteration f) => f?.file;
    }

    public class Folder : EntityBase
    {
        public Folder(Connection con, WS.Folder folder) : base(con, "FLDR", folder.Id, folder.Id, folder.Name) { FullName = folder.FullName; }
        public string FullName { get; }
    }

    public class ItemRevision : EntityBase
    {
        public ItemRevision(Connection con, WS.Item item) : base(con, "ITEM", item.Id, item.MasterId, item.ItemNum) { }
    }

    public class ChangeOrder : EntityBase
    {
        public ChangeOrder(Connection con, WS.ChangeOrder co) : base(con, "CO", co.Id, co.Id, co.Num) { }
    }

    public class CustomObject : EntityBase
    {
        public CustomObject(Connection con, WS.CustEnt ce) : base(con, "CUSTENT", ce.Id, ce.Id, ce.Name) { }
    }
}

namespace Autodesk.DataManagement.Client.Framework.Vault.Currency.Properties
{
    public enum PropertyDefinitionFilter { IncludeAll, IncludeUserDefined, IncludeSystem }

    public class PropertyDefinition
    {
        internal PropertyDefinition(string systemName, string displayName, long wsId) { SystemName = systemName; DisplayName = displayName; WsId = wsId; }
        public string SystemName { get; }
        public string DisplayName { get; }
        internal long WsId { get; }
    }

    public class PropertyDefinitionDictionary
    {
        readonly Dictionary<string, PropertyDefinition> defs = new Dictionary<string, PropertyDefinition>(StringComparer.OrdinalIgnoreCase);
        internal void Add(PropertyDefinition d) { if (!defs.ContainsKey(d.SystemName)) defs[d.SystemName] = d; }
        public PropertyDefinition this[string systemName] => defs.TryGetValue(systemName, out var d) ? d : throw new KeyNotFoundException(systemName);
    }

    /// <summary>An icon value: a blank placeholder image; Tag names what it stands for.</summary>
    public class ImageInfo
    {
        internal ImageInfo(string tag) { Tag = tag; }
        public string Tag { get; }
        /// <summary>
        /// This is always a blank 16 by 16 bitmap, unlike the framework, which returns the icon
        /// that the value stands for.
        /// </summary>
        public Image GetImage() => new Bitmap(16, 16);
    }

    /// <summary>The file status value; Tag is CheckedOut, Locked, Outdated, Released or UpToDate.</summary>
    public class EntityStatusImageInfo : ImageInfo
    {
        internal EntityStatusImageInfo(string status) : base(status) { }
    }

    public class PropertyValues
    {
        readonly Dictionary<Tuple<long, string>, object> values = new Dictionary<Tuple<long, string>, object>();
        internal void Set(IEntity e, PropertyDefinition d, object v) => values[Tuple.Create(e.EntityIterationId, d.SystemName)] = v;
        public object GetValue(IEntity entity, PropertyDefinition propertyDefinition) =>
            values.TryGetValue(Tuple.Create(entity.EntityIterationId, propertyDefinition.SystemName), out var v) ? v : null;
    }
}

namespace Autodesk.DataManagement.Client.Framework.Vault.Settings
{
    public class AcquireFilesSettings
    {
        public enum AcquisitionOption { Download, Checkout }
        public enum SyncWithRemoteSite { Download, Force }

        public class AcquireFileResolutionOptions
        {
            public enum OverwriteOptions { ForceOverwriteAll, IfModified, NoOverwrite }
            public OverwriteOptions OverwriteOption { get; set; } = OverwriteOptions.IfModified;
            public SyncWithRemoteSite SyncWithRemoteSiteSetting { get; set; }
        }

        public class FileRelationshipGatheringSettings
        {
            public bool IncludeChildren { get; set; }
            public bool IncludeLibraryContents { get; set; }
            public bool IncludeParents { get; set; }
            public bool IncludeRelatedDocumentation { get; set; }
            public bool RecurseChildren { get; set; }
            public bool RecurseParents { get; set; }
            public bool ReleaseBiased { get; set; }
            public Currency.VersionGatheringOption VersionGatheringOption { get; set; } = Currency.VersionGatheringOption.Actual;
        }

        public class RelationshipGatheringOptions
        {
            public FileRelationshipGatheringSettings FileRelationshipSettings { get; } = new FileRelationshipGatheringSettings();
        }

        /// <summary>
        /// Both arguments are ignored, so a new settings object keeps only the initializers below
        /// (IfModified overwrite, Actual versions, no relationship gathering), while the framework
        /// fills in its defaults when useDefaults is true.
        /// </summary>
        public AcquireFilesSettings(Connection connection, bool useDefaults) { }

        public FolderPathAbsolute LocalPath { get; set; }
        public AcquisitionOption DefaultAcquisitionOption { get; set; }
        public AcquireFileResolutionOptions OptionsResolution { get; } = new AcquireFileResolutionOptions();
        public RelationshipGatheringOptions OptionsRelationshipGathering { get; } = new RelationshipGatheringOptions();
        internal List<Tuple<FileIteration, AcquisitionOption>> ToAcquire { get; } = new List<Tuple<FileIteration, AcquisitionOption>>();

        public void AddFileToAcquire(FileIteration file, AcquisitionOption option) => ToAcquire.Add(Tuple.Create(file, option));
    }
}

namespace Autodesk.DataManagement.Client.Framework.Vault.Results
{
    public class AcquireFilesResults
    {
        internal AcquireFilesResults(IEnumerable<FileAcquisitionResult> results) { FileResults = results.ToList(); }
        public IEnumerable<FileAcquisitionResult> FileResults { get; }
    }

    public class FileAcquisitionResult
    {
        public enum AcquisitionStatus { Success, Failure }
        public AcquisitionStatus Status { get; internal set; }
        public Exception Exception { get; internal set; }
        public FilePathAbsolute LocalPath { get; internal set; }
        public FileIteration File { get; internal set; }
    }
}
