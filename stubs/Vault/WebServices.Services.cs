// Stand-in for the Vault web services (Autodesk.Connectivity.WebServices: document, item, change-order,
// custom-object, property, category, admin, job and revision services): the calls the project's files
// make, each answered from the in-memory vault (StandInVault.cs).
using System;
using System.Collections.Generic;
using System.Linq;
using VaultStandIn;

namespace Autodesk.Connectivity.WebServices
{
    public abstract class ServiceBase
    {
        internal StandInVault V;
        internal long UserId;
        internal ServiceBase(StandInVault v, long userId) { V = v; UserId = userId; }
        internal static T[] NullIfEmpty<T>(IEnumerable<T> items) { var a = items.ToArray(); return a.Length == 0 ? null : a; }
    }

    public class DocumentService : ServiceBase
    {
        internal DocumentService(StandInVault v, long u) : base(v, u) { }

        public Folder GetFolderById(long folderId) => V.ToFolder(V.FolderById(folderId));
        public Folder GetFolderByPath(string path) => V.ToFolder(V.FolderByPath(path));
        public Folder[] GetFoldersByPaths(string[] paths) => paths.Select(GetFolderByPath).ToArray();
        public Folder[] GetFoldersByParentId(long parentFolderId, bool recurse) => NullIfEmpty(V.SubFolders(parentFolderId, recurse).Select(V.ToFolder));
        public Folder[] GetFoldersByFileMasterId(long fileMasterId) => new[] { GetFolderById(V.Latest(fileMasterId).FolderId) };

        public File GetFileById(long fileId) => V.ToFile(V.FileById(fileId));
        public File[] GetFilesByIds(long[] fileIds) => fileIds.Select(GetFileById).ToArray();
        public File GetLatestFileByMasterId(long masterId) => V.ToFile(V.Latest(masterId));
        public long[] GetLatestFileIdsByIds(long[] fileIds) => fileIds.Select(id => V.Latest(V.FileById(id).MasterId).Id).ToArray();

        public File[] GetLatestFilesByFolderId(long folderId, bool includeHidden)
        {
            V.FolderById(folderId);
            return NullIfEmpty(V.LatestFiles().Where(f => f.FolderId == folderId && (includeHidden || !f.Hidden)).OrderBy(f => f.MasterId).Select(V.ToFile));
        }

        /// <summary>A path that holds no file gives a file with no Name and Id -1.</summary>
        public File[] FindLatestFilesByPaths(string[] filePaths) => filePaths.Select(p =>
        {
            var path = p.Replace('\\', '/');
            var cut = path.LastIndexOf('/');
            try
            {
                var folder = V.FolderByPath(path.Substring(0, cut));
                var f = V.LatestFiles().FirstOrDefault(x => x.FolderId == folder.Id && StandInVault.Same(x.Name, path.Substring(cut + 1)));
                if (f != null) return V.ToFile(f);
            }
            catch (ArgumentException) { }
            return new File { Id = -1, MasterId = -1 };
        }).ToArray();

        /// <summary>
        /// Unlike Vault, where downloadTicket is an out parameter that hands back a ticket for the
        /// file's bytes, this stub takes it as a plain argument and ignores it, as it does option,
        /// machine and comment, so no download ticket comes out of a checkout here.
        /// </summary>
        public File CheckoutFile(long fileId, CheckoutFileOptions option, string machine, string localPath, string comment, ByteArray downloadTicket)
        {
            var f = V.FileById(fileId);
            var latest = V.Latest(f.MasterId);
            if (latest.Id != f.Id) throw new InvalidOperationException("Only the latest version of " + f.Name + " can be checked out");
            if (latest.CheckedOut) throw new InvalidOperationException(f.Name + " is already checked out");
            if (latest.Locked) throw new InvalidOperationException(f.Name + " is locked");
            latest.CheckedOut = true; latest.CheckedOutPath = localPath; latest.CheckedOutBy = UserId;
            return V.ToFile(latest);
        }

        /// <summary>Checks in the bytes that the filestore's upload ticket stands for as a new version; the file must be checked out.</summary>
        public File CheckinUploadedFile(long fileMasterId, string comment, bool keepCheckedOut, DateTime lastWrite, FileAssocParam[] associations,
            object bom, bool copyBom, string newFileName, FileClassification fileClassification, bool hidden, ByteArray uploadTicket)
        {
            var latest = V.Latest(fileMasterId);
            if (!latest.CheckedOut) throw new InvalidOperationException(latest.Name + " is not checked out");
            var bytes = V.Uploaded(uploadTicket);
            latest.CheckedOut = false;
            var r = V.NewVersion(fileMasterId, comment, n =>
            {
                n.Bytes = bytes; n.Name = newFileName ?? n.Name; n.FileClass = fileClassification; n.Hidden = hidden;
                n.CheckedOut = keepCheckedOut;
            });
            if (associations != null)
            {
                V.Deps.RemoveAll(a => a.Par == r.Id);
                foreach (var a in associations.Where(a => a.Typ == AssociationType.Dependency)) V.Deps.Add(new AssocRec { Par = r.Id, Cld = a.CldFileId });
            }
            return V.ToFile(r);
        }

        public void DeleteFileFromFolderUnconditional(long fileMasterId, long folderId)
        {
            var versions = V.Files.Values.Where(f => f.MasterId == fileMasterId && f.FolderId == folderId && !f.Deleted).ToList();
            if (versions.Count == 0) throw new ArgumentException("File master " + fileMasterId + " is not in folder " + folderId);
            versions.ForEach(f => f.Deleted = true);
        }

        /// <summary>
        /// Unlike the Vault server, which builds the number from the scheme's fields and the given
        /// inputs, this stub ignores fieldInputs and any fields of the scheme: it gives Prefix plus
        /// the scheme's running counter padded with zeros to Digits. For example, prefix "P-",
        /// Digits 4 and a next number of 7 give "P-0007", and the next call gives "P-0008".
        /// </summary>
        public string GenerateFileNumber(long numSchmId, string[] fieldInputs)
        {
            var s = V.NumSchms.First(n => n.Id == numSchmId);
            return s.Prefix + V.NextNumber(numSchmId).ToString().PadLeft(s.Digits, '0');
        }

        /// <summary>
        /// The numSchmType argument is ignored and every seeded scheme comes back, where Vault
        /// returns only the schemes of the asked type; only SchmID and Name are filled.
        /// </summary>
        public NumSchm[] GetNumberingSchemesByType(NumSchmType numSchmType) => V.NumSchms.Select(n => new NumSchm { SchmID = n.Id, Name = n.Name }).ToArray();

        public Lnk[] GetLinksByParentIds(long[] parentIds, string[] entityClassIds) =>
            NullIfEmpty(V.Links.Where(l => parentIds.Contains(l.ParentId) && (entityClassIds == null || entityClassIds.Any(c => StandInVault.Same(c, l.EntClassId))))
                .Select(l => new Lnk { Id = l.Id, ParentId = l.ParentId, ToEntId = l.ToEntId, EntClassId = l.EntClassId }));

        public File[] UpdateFilePropertyDefinitions(long[] masterIds, long[] addedPropDefIds, long[] removedPropDefIds, string comment) =>
            masterIds.Select(m => V.ToFile(V.NewVersion(m, comment, n => V.UpdateDefinitions("FILE", n.Id, addedPropDefIds, removedPropDefIds)))).ToArray();

        // ----- associations -----
        public FileAssocArray[] GetLatestFileAssociationsByMasterIds(long[] masterIds, FileAssociationTypeEnum parentAssociationType, bool parentRecurse,
            FileAssociationTypeEnum childAssociationType, bool childRecurse, bool includeRelatedDocuments, bool includeHidden, bool releasedBiased) =>
            masterIds.Select(m => Associations(V.Latest(m), parentAssociationType, parentRecurse, childAssociationType, childRecurse, includeRelatedDocuments, includeHidden, true)).ToArray();

        public FileAssocArray[] GetRevisionFileAssociationsByIds(long[] fileIds, FileAssociationTypeEnum parentAssociationType, bool parentRecurse,
            FileAssociationTypeEnum childAssociationType, bool childRecurse, bool includeRelatedDocuments, bool includeHidden, bool releasedBiased) =>
            fileIds.Select(id => Associations(V.FileById(id), parentAssociationType, parentRecurse, childAssociationType, childRecurse, includeRelatedDocuments, includeHidden, false)).ToArray();

        FileAssocArray Associations(FileRec top, FileAssociationTypeEnum parType, bool parRecurse, FileAssociationTypeEnum cldType, bool cldRecurse, bool related, bool hidden, bool latest)
        {
            var result = new List<FileAssoc>();
            FileRec Resolve(long id) { var f = V.Files.TryGetValue(id, out var x) && !x.Deleted ? x : null; return f == null ? null : latest ? V.Latest(f.MasterId) : f; }
            bool Wanted(FileRec f) => f != null && (hidden || !f.Hidden);
            bool Gathers(FileAssociationTypeEnum t) => t == FileAssociationTypeEnum.Dependency || t == FileAssociationTypeEnum.All;

            var seen = new HashSet<long> { top.MasterId };
            var todo = new Queue<FileRec>(new[] { top });
            while (Gathers(cldType) && todo.Count > 0)
            {
                var par = todo.Dequeue();
                foreach (var a in V.Deps.Where(a => a.Par == par.Id).ToList())
                {
                    var cld = Resolve(a.Cld);
                    if (!Wanted(cld)) continue;
                    result.Add(new FileAssoc { ParFile = V.ToFile(par), CldFile = V.ToFile(cld), Typ = AssociationType.Dependency });
                    if (cldRecurse && seen.Add(cld.MasterId)) todo.Enqueue(cld);
                }
            }
            seen = new HashSet<long> { top.MasterId };
            todo = new Queue<FileRec>(new[] { top });
            while (Gathers(parType) && todo.Count > 0)
            {
                var cld = todo.Dequeue();
                var parents = V.LatestFiles().Where(p => V.Deps.Any(a => a.Par == p.Id && V.Files.TryGetValue(a.Cld, out var c) && c.MasterId == cld.MasterId)).ToList();
                foreach (var par in parents.Where(Wanted))
                {
                    result.Add(new FileAssoc { ParFile = V.ToFile(par), CldFile = V.ToFile(cld), Typ = AssociationType.Dependency });
                    if (parRecurse && seen.Add(par.MasterId)) todo.Enqueue(par);
                }
            }
            if (related)
                foreach (var a in V.Attachments.Where(a => a.Par == top.Id).ToList())
                {
                    var cld = Resolve(a.Cld);
                    if (Wanted(cld)) result.Add(new FileAssoc { ParFile = V.ToFile(top), CldFile = V.ToFile(cld), Typ = AssociationType.Attachment });
                }
            return new FileAssocArray { FileAssocs = result.ToArray() };
        }

        // ----- design-visualization attachments -----
        public void AddDesignVisualizationFileAttachment(long fileId, FileAssocParam attachment)
        {
            V.FileById(fileId); V.FileById(attachment.CldFileId);
            if (!V.Attachments.Any(a => a.Par == fileId && a.Cld == attachment.CldFileId))
                V.Attachments.Add(new AssocRec { Par = fileId, Cld = attachment.CldFileId });
        }

        public void SetDesignVisualizationAttachmentStatusById(long fileId, DesignVisualizationAttachmentStatus status)
        {
            V.FileById(fileId); V.AttachmentStatus[fileId] = status;
        }

        /// <summary>The attachments of every version of each master, parent as attached.</summary>
        public FileAssocArray[] GetDesignVisualizationAttachmentsByFileMasterIds(long[] fileMasterIds) => fileMasterIds.Select(m => new FileAssocArray
        {
            FileAssocs = V.Attachments.Where(a => V.Files[a.Par].MasterId == m && !V.Files[a.Par].Deleted && !V.Files[a.Cld].Deleted)
                .Select(a => new FileAssoc { ParFile = V.ToFile(V.Files[a.Par]), CldFile = V.ToFile(V.Files[a.Cld]), Typ = AssociationType.Attachment }).ToArray(),
        }).ToArray();
    }

    public class DocumentServiceExtensions : ServiceBase
    {
        internal DocumentServiceExtensions(StandInVault v, long u) : base(v, u) { }

        public LfCycDef[] GetAllLifeCycleDefinitions() => V.LfcDefs.Select(V.ToLfcDef).ToArray();

        public Folder AddFolderWithCategory(string folderName, long parentId, bool isLibrary, long categoryId)
        {
            V.FolderById(parentId);
            if (V.Folders.Values.Any(f => f.ParId == parentId && StandInVault.Same(f.Name, folderName)))
                throw new InvalidOperationException("Folder " + folderName + " exists");
            var r = new FolderRec { Id = V.NewId(), ParId = parentId, Name = folderName, IsLib = isLibrary };
            V.Folders[r.Id] = r;
            V.AssignCategory(r, categoryId);
            return V.ToFolder(r);
        }

        public File[] UpdateFileCategories(long[] masterIds, long[] categoryIds, string comment) =>
            masterIds.Select((m, i) => V.ToFile(V.NewVersion(m, comment, n => V.AssignCategory(n, categoryIds[i])))).ToArray();

        public File[] UpdateFileLifeCycleDefinitions(long[] masterIds, long[] lifeCycleDefIds, long[] stateIds, string comment) =>
            masterIds.Select((m, i) => V.ToFile(V.NewVersion(m, comment, n => V.SetLifeCycle(n, lifeCycleDefIds[i], stateIds[i])))).ToArray();

        public File[] UpdateFileLifeCycleStates(long[] masterIds, long[] stateIds, string comment) =>
            masterIds.Select((m, i) => V.ToFile(V.NewVersion(m, comment, n => V.SetState(n, stateIds[i])))).ToArray();

        public Folder[] UpdateFolderLifeCycleDefinitions(long[] folderIds, long[] lifeCycleDefIds, long[] stateIds, string comment) =>
            folderIds.Select((id, i) => { var f = V.FolderById(id); V.SetLifeCycle(f, lifeCycleDefIds[i], stateIds[i]); return V.ToFolder(f); }).ToArray();

        public Folder[] UpdateFolderLifeCycleStates(long[] folderIds, long[] stateIds, string comment) =>
            folderIds.Select((id, i) => { var f = V.FolderById(id); V.SetState(f, stateIds[i]); return V.ToFolder(f); }).ToArray();

        public void UpdateFolderProperties(long[] folderIds, PropInstParamArray[] propInstParamArrays)
        {
            for (int i = 0; i < folderIds.Length; i++) { V.FolderById(folderIds[i]); V.SetValues("FLDR", folderIds[i], propInstParamArrays[i].Items); }
        }

        public void UpdateFolderPropertyDefinitions(long[] folderIds, long[] addedPropDefIds, long[] removedPropDefIds)
        {
            foreach (var id in folderIds) { V.FolderById(id); V.UpdateDefinitions("FLDR", id, addedPropDefIds, removedPropDefIds); }
        }
    }

    public class ItemService : ServiceBase
    {
        internal ItemService(StandInVault v, long u) : base(v, u) { }

        public Item[] GetItemsByIds(long[] itemIds) => itemIds.Select(id => V.ToItem(V.ItemById(id))).ToArray();

        ItemRec LatestCommitted(long masterId) => V.ItemById(V.MaxCommitted(masterId));
        ItemRec Pending(long revId) => V.Items.Values.FirstOrDefault(i => i.RevId == revId && !i.Committed)
            ?? throw new InvalidOperationException("Item revision " + revId + " is not being edited");

        /// <summary>Opens a new, uncommitted iteration of each revision, a copy of its latest committed one.</summary>
        public Item[] EditItems(long[] revIds) => revIds.Select(rev =>
        {
            if (V.Items.Values.Any(i => i.RevId == rev && !i.Committed)) throw new InvalidOperationException("Item revision " + rev + " is already being edited");
            var last = V.Items.Values.Where(i => i.RevId == rev && i.Committed).OrderBy(i => i.Id).LastOrDefault()
                ?? throw new ArgumentException("Item revision " + rev + " not found");
            if (last.Locked) throw new InvalidOperationException("Item " + last.Num + " is locked");
            var n = last.Copy();
            n.Id = V.NewId(); n.Committed = false;
            n.FileLinks = last.FileLinks.Select(l => new ItemFileAssoc { ParItemId = n.Id, CldFileId = l.CldFileId, Typ = l.Typ }).ToList();
            n.Attachments = last.Attachments.ToList(); n.BomChildMasters = last.BomChildMasters.ToList();
            V.Items[n.Id] = n;
            V.PropValues[StandInVault.Key("ITEM", n.Id)] = new Dictionary<long, object>(V.Values("ITEM", last.Id));
            return V.ToItem(n);
        }).ToArray();

        public Item[] UpdateItemProperties(long[] itemRevisionIds, PropInstParamArray[] itemPropParamArrays) => itemRevisionIds.Select((rev, i) =>
        {
            var p = Pending(rev); V.SetValues("ITEM", p.Id, itemPropParamArrays[i].Items); return V.ToItem(p);
        }).ToArray();

        public Item UpdateAttachments(long itemRevisionId, Attmt[] attachments)
        {
            var p = Pending(itemRevisionId);
            foreach (var a in attachments ?? new Attmt[0]) V.FileById(a.FileId);
            p.Attachments = (attachments ?? new Attmt[0]).Select(a => new Attmt { FileId = a.FileId, Pin = a.Pin }).ToList();
            return V.ToItem(p);
        }

        public Item[] UpdateAndCommitItems(Item[] items) => items.Select(it =>
        {
            var p = V.ItemById(it.Id);
            if (p.Committed) throw new InvalidOperationException("Item " + p.Num + " is not being edited");
            p.Committed = true; return V.ToItem(p);
        }).ToArray();

        /// <summary>Drops the open edit of each item's master.</summary>
        public void UndoEditItems(long[] itemIds)
        {
            foreach (var id in itemIds)
            {
                if (!V.Items.TryGetValue(id, out var it)) continue;
                foreach (var p in V.Items.Values.Where(i => i.MasterId == it.MasterId && !i.Committed).ToList())
                { V.Items.Remove(p.Id); V.PropValues.Remove(StandInVault.Key("ITEM", p.Id)); }
            }
        }

        public ItemFileAssoc[] GetItemFileAssociationsByItemIds(long[] itemIds, ItemFileLnkTypOpt itemFileLinkTypeOption) =>
            itemIds.SelectMany(id => V.ItemById(id).FileLinks.Where(l => l.Typ == itemFileLinkTypeOption))
                .Select(l => new ItemFileAssoc { ParItemId = l.ParItemId, CldFileId = l.CldFileId, Typ = l.Typ }).ToArray();

        public ItemAttmt[] GetAttachmentsByItemIds(long[] itemIds) => itemIds.Select(id => new ItemAttmt
        {
            ItemId = id, AttmtArray = V.ItemById(id).Attachments.Select(a => new Attmt { FileId = a.FileId, Pin = a.Pin }).ToArray(),
        }).ToArray();

        public ItemAssoc[] GetItemBOMAssociationsByItemIds(long[] itemIds, bool recurse)
        {
            var result = new List<ItemAssoc>();
            var seen = new HashSet<long>();
            var todo = new Queue<ItemRec>(itemIds.Select(V.ItemById));
            while (todo.Count > 0)
            {
                var par = todo.Dequeue();
                foreach (var m in par.BomChildMasters)
                {
                    var cld = LatestCommitted(m);
                    result.Add(new ItemAssoc { ParItemID = par.Id, CldItemID = cld.Id });
                    if (recurse && seen.Add(m)) todo.Enqueue(cld);
                }
            }
            return NullIfEmpty(result);
        }

        /// <summary>Latest committed items linked to any version of the file's master.</summary>
        public Item[] GetItemsByFileId(long fileId)
        {
            var master = V.FileById(fileId).MasterId;
            return V.Items.Values.Where(i => i.Committed).GroupBy(i => i.MasterId).Select(g => g.OrderBy(i => i.Id).Last())
                .Where(i => i.FileLinks.Any(l => V.Files.TryGetValue(l.CldFileId, out var f) && f.MasterId == master))
                .Select(V.ToItem).ToArray();
        }

        public Item[] UpdateItemPropertyDefinitions(long[] itemMasterIds, long[] addedPropDefIds, long[] removedPropDefIds, string comment) =>
            itemMasterIds.Select(m => { var it = LatestCommitted(m); V.UpdateDefinitions("ITEM", it.Id, addedPropDefIds, removedPropDefIds); return V.ToItem(it); }).ToArray();
    }

    public class ChangeOrderService : ServiceBase
    {
        internal ChangeOrderService(StandInVault v, long u) : base(v, u) { }

        public ChangeOrder[] GetChangeOrdersByIds(long[] changeOrderIds) => changeOrderIds.Select(id => V.ToCo(V.CoById(id))).ToArray();

        /// <summary>One entry per change order that has associations of the class; Nothing when none has.</summary>
        public ChangeOrderAssocArray[] GetAssociationsByChangeOrderIDs(long[] changeOrderIds, string entityClassId) =>
            NullIfEmpty(changeOrderIds.Select(id => new ChangeOrderAssocArray
            {
                ChangeOrderId = id, EntClassId = entityClassId,
                EntIdArray = V.CoById(id).Assocs.Where(a => StandInVault.Same(a.Item1, entityClassId)).Select(a => a.Item2).ToArray(),
            }).Where(a => a.EntIdArray.Length > 0));

        public ChangeOrder[] UpdateChangeOrderProperties(long[] changeOrderIds, PropInstParamArray[] propInstParamArrays) => changeOrderIds.Select((id, i) =>
        {
            var c = V.CoById(id);
            if (c.Locked) throw new InvalidOperationException("Change order " + c.Num + " is locked");
            V.SetValues("CO", id, propInstParamArrays[i].Items); return V.ToCo(c);
        }).ToArray();
    }

    public class CustomEntityService : ServiceBase
    {
        internal CustomEntityService(StandInVault v, long u) : base(v, u) { }

        public CustEntDef[] GetAllCustomEntityDefinitions() => V.CustEntDefs.Select(d => new CustEntDef { Id = d.Id, Name = d.Name, DispName = d.DispName }).ToArray();
        public CustEnt[] GetCustomEntitiesByIds(long[] customEntityIds) => customEntityIds.Select(id => V.ToCust(V.CustById(id))).ToArray();

        public CustEnt AddCustomEntity(long customEntityDefinitionId, string name)
        {
            if (!V.CustEntDefs.Any(d => d.Id == customEntityDefinitionId)) throw new ArgumentException("Custom object definition " + customEntityDefinitionId + " not found");
            var c = new CustRec { Id = V.NewId(), DefId = customEntityDefinitionId, Name = name };
            V.CustEnts[c.Id] = c; return V.ToCust(c);
        }

        public CustEnt[] UpdateCustomEntityCategories(long[] customEntityIds, long[] categoryIds) =>
            customEntityIds.Select((id, i) => { var c = V.CustById(id); V.AssignCategory(c, categoryIds[i]); return V.ToCust(c); }).ToArray();

        public CustEnt[] UpdateCustomEntityLifeCycleDefinitions(long[] customEntityIds, long[] lifeCycleDefIds, long[] stateIds, string comment) =>
            customEntityIds.Select((id, i) => { var c = V.CustById(id); V.SetLifeCycle(c, lifeCycleDefIds[i], stateIds[i]); return V.ToCust(c); }).ToArray();

        public CustEnt[] UpdateCustomEntityLifeCycleStates(long[] customEntityIds, long[] stateIds, string comment) =>
            customEntityIds.Select((id, i) => { var c = V.CustById(id); V.SetState(c, stateIds[i]); return V.ToCust(c); }).ToArray();

        public CustEnt[] UpdateCustomEntityProperties(long[] customEntityIds, PropInstParamArray[] propInstParamArrays) =>
            customEntityIds.Select((id, i) => { var c = V.CustById(id); V.SetValues("CUSTENT", id, propInstParamArrays[i].Items); return V.ToCust(c); }).ToArray();

        public void UpdateCustomEntityPropertyDefinitions(long[] customEntityIds, long[] addedPropDefIds, long[] removedPropDefIds)
        {
            foreach (var id in customEntityIds) { V.CustById(id); V.UpdateDefinitions("CUSTENT", id, addedPropDefIds, removedPropDefIds); }
        }
    }

    public class PropertyService : ServiceBase
    {
        internal PropertyService(StandInVault v, long u) : base(v, u) { }

        public PropDef[] GetPropertyDefinitionsByEntityClassId(string entityClassId) =>
            V.PropDefs.Where(d => d.Classes.Any(c => StandInVault.Same(c, entityClassId))).Select(V.ToPropDef).ToArray();

        /// <summary>One value per entity and asked definition that the entity holds.</summary>
        public PropInst[] GetProperties(string entityClassId, long[] entityIds, long[] propertyDefIds)
        {
            var result = new List<PropInst>();
            foreach (var id in entityIds)
            {
                V.Rec(entityClassId, id);
                foreach (var d in (propertyDefIds ?? new long[0]).Select(V.PropDefById))
                {
                    var val = V.ReadValue(entityClassId, id, d, out bool held);
                    if (held) result.Add(new PropInst { EntityId = id, PropDefId = d.Id, Val = val, ValTyp = d.Typ });
                }
            }
            return result.ToArray();
        }

        public PropDefInfo[] GetPropertyDefinitionInfosByEntityClassId(string entityClassId, long[] propertyDefIds) =>
            GetPropertyDefinitionsByEntityClassId(entityClassId).Where(d => propertyDefIds == null || propertyDefIds.Contains(d.Id)).Select(d =>
            {
                var r = V.PropDefById(d.Id);
                return new PropDefInfo { PropDef = d, ListValArray = r.ListVals?.ToArray(), EntClassCtntSrcPropCfgArray = r.Cfgs, PropConstrArray = r.Constrs };
            }).ToArray();

        public PropDefInfo UpdatePropertyDefinitionInfo(PropDef propDef, EntClassCtntSrcPropCfg[] entClassCtntSrcPropCfgs, PropConstr[] propConstrs, object[] listValues)
        {
            var r = V.PropDefById(propDef.Id);
            r.DispName = propDef.DispName ?? r.DispName;
            r.Cfgs = entClassCtntSrcPropCfgs ?? new EntClassCtntSrcPropCfg[0];
            r.Constrs = propConstrs ?? new PropConstr[0];
            r.ListVals = listValues?.Length > 0 ? listValues.ToArray() : null;
            return new PropDefInfo { PropDef = V.ToPropDef(r), ListValArray = r.ListVals?.ToArray(), EntClassCtntSrcPropCfgArray = r.Cfgs, PropConstrArray = r.Constrs };
        }
    }

    public class CategoryService : ServiceBase
    {
        internal CategoryService(StandInVault v, long u) : base(v, u) { }

        /// <summary>
        /// The activeOnly flag is ignored: every category of the entity class is returned, active
        /// or not.
        /// </summary>
        public Cat[] GetCategoriesByEntityClassId(string entityClassId, bool activeOnly) =>
            V.Cats.Where(c => StandInVault.Same(c.EntClassId, entityClassId)).Select(V.ToCat).ToArray();

        public Cat GetCategoryById(long categoryId) => V.ToCat(V.CatById(categoryId));
    }

    public class AdminService : ServiceBase
    {
        internal AdminService(StandInVault v, long u) : base(v, u) { }

        /// <summary>
        /// Only Id, Name and IsActive are filled; the other User fields, such as Email, FirstName
        /// and LastName, stay empty, unlike a Vault server, which returns them.
        /// </summary>
        static User ToUser(UserRec u) => new User { Id = u.Id, Name = u.Name, IsActive = u.IsActive };
        public User[] GetAllUsers() => V.Users.Select(ToUser).ToArray();
        public Group[] GetAllGroups() => V.Groups.Select(g => new Group { Id = g.Id, Name = g.Name, IsActive = g.IsActive }).ToArray();

        public Group GetGroupByName(string groupName) =>
            GetAllGroups().FirstOrDefault(g => StandInVault.Same(g.Name, groupName)) ?? throw new ArgumentException("Group " + groupName + " not found");

        public User[] GetMemberUsersByGroupId(long groupId)
        {
            var g = V.Groups.FirstOrDefault(x => x.Id == groupId) ?? throw new ArgumentException("Group " + groupId + " not found");
            return NullIfEmpty(V.Users.Where(u => g.Members.Contains(u.Id)).Select(ToUser)) ?? new User[0];
        }
    }

    public class JobService : ServiceBase
    {
        internal JobService(StandInVault v, long u) : base(v, u) { }

        /// <summary>Queues the job; StandInVault.Jobs reads it back.</summary>
        public void AddJob(string jobType, string description, JobParam[] paramArray, int priority)
        {
            // This stub's AddJob returns nothing, whereas Vault's JobService.AddJob returns the
            // Job it queued; here the queued job is read back from StandInVault.Jobs.
            var j = new StandInJob { Id = V.NewId(), JobType = jobType, Description = description, Priority = priority };
            foreach (var p in paramArray ?? new JobParam[0]) j.Params[p.Name ?? ""] = p.Val;
            V.Jobs.Add(j);
        }
    }

    public class RevisionService : ServiceBase
    {
        internal RevisionService(StandInVault v, long u) : base(v, u) { }

        public RevDefInfo GetAllRevisionDefinitionInfo() => new RevDefInfo { RevDefArray = V.RevDefs.Select(r => new RevDef { Id = r.Id, DispName = r.DispName }).ToArray() };
    }
}
