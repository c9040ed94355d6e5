// Stand-in for the Vault server: an in-memory vault that keeps what it is given (folders, file versions
// with their bytes, properties, items, change orders, custom objects, categories, lifecycles, numbering
// schemes, links, associations, users, groups, queued jobs) and answers every service call from it.
// The public members below are the seeding API that tests and examples use to lay out a vault.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Autodesk.Connectivity.WebServices;
using Autodesk.DataManagement.Client.Framework.Vault.Currency.Connections;
using WsFile = Autodesk.Connectivity.WebServices.File;

namespace VaultStandIn
{
    /// <summary>A job queued with JobService.AddJob.</summary>
    public class StandInJob
    {
        public long Id { get; internal set; }
        public string JobType { get; internal set; }
        public string Description { get; internal set; }
        public int Priority { get; internal set; }
        public Dictionary<string, string> Params { get; } = new Dictionary<string, string>();
    }

    public class StandInVault
    {
        static readonly List<StandInVault> vaults = new List<StandInVault>();
        static StandInVault loginVault;
        static string loginUser;

        public string Server { get; }
        public string Name { get; }
        /// <summary>Local folder that the vault root "$" maps onto (WorkingFoldersManager).</summary>
        public string WorkingRoot { get; set; }
        public List<StandInJob> Jobs { get; } = new List<StandInJob>();

        /// <summary>Creates a vault reachable as (server, name); its root folder "$" has Id 1.</summary>
        public StandInVault(string server = "localhost", string name = "Vault")
        {
            Server = server; Name = name;
            Folders[1] = new FolderRec { Id = 1, ParId = 0, Name = "$" };
            lock (vaults) { vaults.RemoveAll(v => Same(v.Server, server) && Same(v.Name, name)); vaults.Add(this); }
        }

        public static StandInVault Find(string server, string name)
        {
            lock (vaults)
                return vaults.LastOrDefault(v => Same(v.Server, server) && Same(v.Name, name))
                    ?? throw new InvalidOperationException("No vault '" + name + "' on server '" + server + "'");
        }

        /// <summary>Folder the job DLLs are built into: the value for VaultClientInstallPath (it holds "Explorer").</summary>
        public static string VaultClientInstallPath =>
            typeof(StandInVault).Assembly.GetCustomAttributes<AssemblyMetadataAttribute>().First(a => a.Key == "VaultClientInstallPath").Value;

        /// <summary>The log-in that Forms Library.Login answers with; none makes Login return Nothing.</summary>
        public void SetLogin(string userName) { UserByName(userName); loginVault = this; loginUser = userName; }
        public static void ClearLogin() { loginVault = null; loginUser = null; }
        internal static Connection LoginConnection() => loginVault?.Connect(loginUser);

        /// <summary>A connection signed in as this user, the way a log-in gives one.</summary>
        public Connection Connect(string userName)
        {
            var u = UserByName(userName);
            var wsm = new Autodesk.Connectivity.WebServicesTools.WebServiceManager(
                new Autodesk.Connectivity.WebServicesTools.UserPasswordCredentials(Server, Name, u.Name, u.Password));
            return new Connection(wsm, Name, u.Id, Server, AuthenticationFlags.Standard);
        }

        // ---------- seeding ----------
        public long AddUser(string name, string password = "", bool isActive = true)
        {
            var u = new UserRec { Id = NewId(), Name = name, Password = password ?? "", IsActive = isActive };
            Users.Add(u); return u.Id;
        }

        public long AddGroup(string name, params long[] memberUserIds)
        {
            var g = new GroupRec { Id = NewId(), Name = name, IsActive = true };
            g.Members.AddRange(memberUserIds); Groups.Add(g); return g.Id;
        }

        /// <summary>Adds the folder and any missing parents; returns the Id of the last one.</summary>
        public long AddFolder(string path, bool isLibrary = false, long categoryId = 0)
        {
            var parts = path.Replace('\\', '/').Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            long cur = 1;
            for (int i = 1; i < parts.Length; i++)
            {
                var child = Folders.Values.FirstOrDefault(f => f.ParId == cur && Same(f.Name, parts[i]));
                if (child == null)
                {
                    child = new FolderRec { Id = NewId(), ParId = cur, Name = parts[i], IsLib = isLibrary && i == parts.Length - 1 };
                    Folders[child.Id] = child;
                    if (i == parts.Length - 1 && categoryId != 0) AssignCategory(child, categoryId);
                }
                cur = child.Id;
            }
            return cur;
        }

        public WsFile AddFile(string folderPath, string name, byte[] content, FileClassification fileClass = FileClassification.None, bool hidden = false)
            => ToFile(CreateFile(FolderByPath(folderPath).Id, name, content ?? new byte[0], fileClass, hidden, "Seeded"));

        public void SetFileLocked(long fileId, bool locked) => FileById(fileId).Locked = locked;
        public void SetLocked(string entityClassId, long entityId, bool locked) => ((RecBase)Rec(entityClassId, entityId)).Locked = locked;

        /// <summary>A definition for the given entity class ids (FILE, FLDR, ITEM, CO, CUSTENT). A system one is held
        /// by every entity of those classes; system names CategoryName, Name, ClientFileName, State, Number and
        /// VersionNumber take their value from the entity.</summary>
        public long AddPropertyDefinition(string[] entityClassIds, string displayName, string systemName, DataType type = DataType.String, bool isSystem = false, params object[] listValues)
        {
            var d = new PropDefRec { Id = NewId(), DispName = displayName, SysName = systemName ?? displayName, Typ = type, IsSys = isSystem, ListVals = listValues?.Length > 0 ? listValues : null };
            d.Classes.AddRange(entityClassIds);
            PropDefs.Add(d); return d.Id;
        }

        public long AddPropertyDefinition(string entityClassId, string displayName, string systemName, DataType type = DataType.String, bool isSystem = false, params object[] listValues)
            => AddPropertyDefinition(new[] { entityClassId }, displayName, systemName, type, isSystem, listValues);

        /// <summary>Sets a value in place (no new version); the entity then holds the definition.</summary>
        public void SetProperty(string entityClassId, long entityId, string displayName, object value)
        {
            var d = PropDefs.First(p => p.Classes.Contains(entityClassId) && Same(p.DispName, displayName));
            Values(entityClassId, entityId)[d.Id] = value;
        }

        public object GetProperty(string entityClassId, long entityId, string displayName)
        {
            var d = PropDefs.First(p => p.Classes.Contains(entityClassId) && Same(p.DispName, displayName));
            return ReadValue(entityClassId, entityId, d, out _);
        }

        /// <summary>A category; entities put in it take the lifecycle definition given (first state).</summary>
        public long AddCategory(string entityClassId, string name, long lifeCycleDefinitionId = 0)
        {
            var c = new CatRec { Id = NewId(), Name = name, EntClassId = entityClassId, LfCycDefId = lifeCycleDefinitionId };
            Cats.Add(c); return c.Id;
        }

        /// <summary>A lifecycle definition; states named with a leading "*" are released (Consume).</summary>
        public LfCycDef AddLifeCycleDefinition(string name, params string[] states)
        {
            var d = new LfcDefRec { Id = NewId(), Name = name };
            foreach (var s in states)
                d.States.Add(new LfcStateRec { Id = NewId(), DefId = d.Id, Name = s.TrimStart('*'), Released = s.StartsWith("*") });
            LfcDefs.Add(d); return ToLfcDef(d);
        }

        public long AddNumberingScheme(string name, string prefix = "", int digits = 6, long firstNumber = 1)
        {
            var n = new NumSchmRec { Id = NewId(), Name = name, Prefix = prefix ?? "", Digits = digits, Next = firstNumber };
            NumSchms.Add(n); return n.Id;
        }

        public long AddRevisionDefinition(string name)
        {
            var r = new RevDef { Id = NewId(), DispName = name };
            RevDefs.Add(r); return r.Id;
        }

        public long AddCustomEntityDefinition(string name)
        {
            var d = new CustEntDef { Id = NewId(), Name = name, DispName = name };
            CustEntDefs.Add(d); return d.Id;
        }

        /// <summary>A committed item (first iteration); returns it.</summary>
        public Item AddItem(string number, long categoryId = 0)
        {
            var it = new ItemRec { Id = NewId(), Num = number, Committed = true };
            it.MasterId = it.Id; it.RevId = NewId();
            Items[it.Id] = it;
            if (categoryId != 0) AssignCategory(it, categoryId);
            return ToItem(it);
        }

        public void LinkFileToItem(long itemId, long fileId, ItemFileLnkTypOpt linkType = ItemFileLnkTypOpt.Primary)
            => ItemById(itemId).FileLinks.Add(new ItemFileAssoc { ParItemId = itemId, CldFileId = fileId, Typ = linkType });

        public void AddBomChild(long parentItemId, long childItemId)
            => ItemById(parentItemId).BomChildMasters.Add(ItemById(childItemId).MasterId);

        public ChangeOrder AddChangeOrder(string number)
        {
            var co = new CoRec { Id = NewId(), Num = number };
            ChangeOrders[co.Id] = co; return ToCo(co);
        }

        public void AssociateWithChangeOrder(long changeOrderId, string entityClassId, long entityId)
            => CoById(changeOrderId).Assocs.Add(Tuple.Create(entityClassId, entityId));

        public long AddLink(long parentId, string toEntityClassId, long toEntityId)
        {
            var l = new Lnk { Id = NewId(), ParentId = parentId, ToEntId = toEntityId, EntClassId = toEntityClassId };
            Links.Add(l); return l.Id;
        }

        /// <summary>The parent file version depends on the child (an assembly on its part).</summary>
        public void AddFileDependency(long parentFileId, long childFileId) => Deps.Add(new AssocRec { Par = parentFileId, Cld = childFileId });

        /// <summary>The bytes kept for a file version.</summary>
        public byte[] GetFileContent(long fileId) => (byte[])FileById(fileId).Bytes.Clone();

        /// <summary>The design-visualization attachment status last set for a file (None when never set).</summary>
        public DesignVisualizationAttachmentStatus GetAttachmentStatus(long fileId) => AttachmentStatus.TryGetValue(fileId, out var s) ? s : DesignVisualizationAttachmentStatus.None;

        public static StandInVault Of(Connection connection) => connection.WebServiceManager.StandIn;

        // ---------- kept data ----------
        internal long nextId = 1;
        internal long NewId() => ++nextId;
        internal readonly Dictionary<long, FolderRec> Folders = new Dictionary<long, FolderRec>();
        internal readonly Dictionary<long, FileRec> Files = new Dictionary<long, FileRec>();
        internal readonly Dictionary<long, ItemRec> Items = new Dictionary<long, ItemRec>();
        internal readonly Dictionary<long, CoRec> ChangeOrders = new Dictionary<long, CoRec>();
        internal readonly Dictionary<long, CustRec> CustEnts = new Dictionary<long, CustRec>();
        internal readonly List<CustEntDef> CustEntDefs = new List<CustEntDef>();
        internal readonly List<PropDefRec> PropDefs = new List<PropDefRec>();
        internal readonly Dictionary<string, Dictionary<long, object>> PropValues = new Dictionary<string, Dictionary<long, object>>();
        internal readonly List<CatRec> Cats = new List<CatRec>();
        internal readonly List<LfcDefRec> LfcDefs = new List<LfcDefRec>();
        internal readonly List<NumSchmRec> NumSchms = new List<NumSchmRec>();
        internal readonly List<RevDef> RevDefs = new List<RevDef>();
        internal readonly List<Lnk> Links = new List<Lnk>();
        internal readonly List<AssocRec> Deps = new List<AssocRec>();
        internal readonly List<AssocRec> Attachments = new List<AssocRec>();
        internal readonly Dictionary<long, DesignVisualizationAttachmentStatus> AttachmentStatus = new Dictionary<long, DesignVisualizationAttachmentStatus>();
        internal readonly List<UserRec> Users = new List<UserRec>();
        internal readonly List<GroupRec> Groups = new List<GroupRec>();
        internal readonly Dictionary<string, long> Tickets = new Dictionary<string, long>();
        internal readonly Dictionary<string, byte[]> Uploads = new Dictionary<string, byte[]>();

        /// <summary>The filestore keeps uploaded bytes and hands back a ticket that a check-in takes once.</summary>
        internal ByteArray Upload(byte[] bytes)
        {
            var ticket = Guid.NewGuid().ToString("N");
            Uploads[ticket] = bytes;
            return new ByteArray { Bytes = System.Text.Encoding.ASCII.GetBytes(ticket) };
        }

        internal byte[] Uploaded(ByteArray ticket)
        {
            var key = ticket?.Bytes == null ? "" : System.Text.Encoding.ASCII.GetString(ticket.Bytes);
            if (!Uploads.TryGetValue(key, out var bytes)) throw new ArgumentException("Not an upload ticket of the filestore");
            Uploads.Remove(key);
            return bytes;
        }

        internal static bool Same(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
        static T Found<T>(T value, string what) where T : class => value ?? throw new ArgumentException(what + " not found");

        internal UserRec UserByName(string name) => Found(Users.FirstOrDefault(u => Same(u.Name, name)), "User " + name);
        internal FolderRec FolderById(long id) => Folders.TryGetValue(id, out var f) ? f : throw new ArgumentException("Folder " + id + " not found");
        internal FileRec FileById(long id) => Files.TryGetValue(id, out var f) && !f.Deleted ? f : throw new ArgumentException("File " + id + " not found");
        internal ItemRec ItemById(long id) => Items.TryGetValue(id, out var i) ? i : throw new ArgumentException("Item " + id + " not found");
        internal CoRec CoById(long id) => ChangeOrders.TryGetValue(id, out var c) ? c : throw new ArgumentException("Change order " + id + " not found");
        internal CustRec CustById(long id) => CustEnts.TryGetValue(id, out var c) ? c : throw new ArgumentException("Custom object " + id + " not found");
        internal CatRec CatById(long id) => Found(Cats.FirstOrDefault(c => c.Id == id), "Category " + id);
        internal PropDefRec PropDefById(long id) => Found(PropDefs.FirstOrDefault(p => p.Id == id), "Property definition " + id);
        internal LfcStateRec StateById(long id) => Found(LfcDefs.SelectMany(d => d.States).FirstOrDefault(s => s.Id == id), "Lifecycle state " + id);
        internal LfcDefRec LfcDefById(long id) => Found(LfcDefs.FirstOrDefault(d => d.Id == id), "Lifecycle definition " + id);

        internal string FolderPath(FolderRec f) => f.Id == 1 ? "$" : FolderPath(FolderById(f.ParId)) + "/" + f.Name;

        internal FolderRec FolderByPath(string path)
        {
            var parts = (path ?? "").Replace('\\', '/').Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            if (parts.Length == 0 || parts[0] != "$") throw new ArgumentException("Not a vault path: " + path);
            var cur = Folders[1];
            foreach (var p in parts.Skip(1))
                cur = Found(Folders.Values.FirstOrDefault(f => f.ParId == cur.Id && Same(f.Name, p)), "Folder " + path);
            return cur;
        }

        internal IEnumerable<FolderRec> SubFolders(long parentId, bool recurse)
        {
            foreach (var f in Folders.Values.Where(f => f.ParId == parentId && f.Id != 1).OrderBy(f => f.Id).ToList())
            {
                yield return f;
                if (recurse) foreach (var s in SubFolders(f.Id, true)) yield return s;
            }
        }

        internal FileRec Latest(long masterId) =>
            Found(Files.Values.Where(f => f.MasterId == masterId && !f.Deleted).OrderBy(f => f.VerNum).LastOrDefault(), "File master " + masterId);

        internal IEnumerable<FileRec> LatestFiles() => Files.Values.Where(f => !f.Deleted).GroupBy(f => f.MasterId).Select(g => g.OrderBy(f => f.VerNum).Last());

        internal FileRec CreateFile(long folderId, string name, byte[] bytes, FileClassification cls, bool hidden, string comment)
        {
            FolderById(folderId);
            if (LatestFiles().Any(f => f.FolderId == folderId && Same(f.Name, name)))
                throw new InvalidOperationException("A file named " + name + " exists in " + FolderPath(FolderById(folderId)));
            var r = new FileRec { Id = NewId(), FolderId = folderId, Name = name, Bytes = bytes, FileClass = cls, Hidden = hidden, VerNum = 1, Comment = comment };
            r.MasterId = r.Id;
            Files[r.Id] = r;
            return r;
        }

        /// <summary>A new version of the master: a copy of the latest with its values and associations, then changed.</summary>
        internal FileRec NewVersion(long masterId, string comment, Action<FileRec> change)
        {
            var old = Latest(masterId);
            if (old.Locked) throw new InvalidOperationException("File " + old.Name + " is locked");
            var r = old.Copy();
            r.Id = NewId(); r.VerNum = old.VerNum + 1; r.Comment = comment;
            Files[r.Id] = r;
            PropValues[Key("FILE", r.Id)] = new Dictionary<long, object>(Values("FILE", old.Id));
            foreach (var list in new[] { Deps, Attachments })
                foreach (var a in list.Where(a => a.Par == old.Id).ToList()) list.Add(new AssocRec { Par = r.Id, Cld = a.Cld });
            change?.Invoke(r);
            return r;
        }

        internal static string Key(string cls, long id) => cls.ToUpperInvariant() + ":" + id;

        internal Dictionary<long, object> Values(string cls, long id)
        {
            if (!PropValues.TryGetValue(Key(cls, id), out var d)) PropValues[Key(cls, id)] = d = new Dictionary<long, object>();
            return d;
        }

        /// <summary>The value of a definition on an entity; held is False when the entity lacks the definition.</summary>
        internal object ReadValue(string cls, long id, PropDefRec d, out bool held)
        {
            held = d.Classes.Any(c => Same(c, cls)) && (d.IsSys || Values(cls, id).ContainsKey(d.Id));
            if (!held) return null;
            if (d.IsSys)
            {
                var v = SystemValue(cls, id, d.SysName, out bool known);
                if (known) return v;
            }
            return Values(cls, id).TryGetValue(d.Id, out var val) ? val : null;
        }

        object SystemValue(string cls, long id, string sys, out bool known)
        {
            known = true;
            IRec r = Rec(cls, id);
            switch (sys)
            {
                case "CategoryName": return r.CatId == 0 ? null : CatById(r.CatId).Name;
                case "State": return r.StateId == 0 ? null : StateById(r.StateId).Name;
                case "Name": case "ClientFileName": return r.RecName;
                case "Number": return r is ItemRec i ? i.Num : r is CoRec c ? c.Num : r.RecName;
                case "VersionNumber": return r is FileRec f ? (object)f.VerNum : null;
            }
            known = false; return null;
        }

        internal IRec Rec(string cls, long id)
        {
            switch (cls.ToUpperInvariant())
            {
                case "FILE": return FileById(id);
                case "FLDR": return FolderById(id);
                case "ITEM": return ItemById(id);
                case "CO": return CoById(id);
                case "CUSTENT": return CustById(id);
            }
            throw new ArgumentException("Unknown entity class " + cls);
        }

        internal void SetValues(string cls, long id, PropInstParam[] values)
        {
            foreach (var p in values ?? new PropInstParam[0])
            {
                var d = PropDefById(p.PropDefId);
                if (!d.Classes.Any(c => Same(c, cls))) throw new ArgumentException(d.DispName + " is no " + cls + " property");
                Values(cls, id)[d.Id] = p.Val;
            }
        }

        internal void UpdateDefinitions(string cls, long id, long[] add, long[] remove)
        {
            var vals = Values(cls, id);
            foreach (var a in add ?? new long[0]) if (!vals.ContainsKey(a)) { PropDefById(a); vals[a] = null; }
            foreach (var r in remove ?? new long[0]) vals.Remove(r);
        }

        internal void AssignCategory(IRec r, long catId)
        {
            var c = CatById(catId);
            r.CatId = catId;
            if (c.LfCycDefId != 0) SetLifeCycle(r, c.LfCycDefId, LfcDefById(c.LfCycDefId).States.First().Id);
        }

        internal void SetLifeCycle(IRec r, long defId, long stateId)
        {
            var d = LfcDefById(defId);
            if (!d.States.Any(s => s.Id == stateId)) throw new ArgumentException("State " + stateId + " is not in lifecycle " + d.Name);
            r.LfcDefId = defId; r.StateId = stateId;
        }

        internal void SetState(IRec r, long stateId)
        {
            if (r.LfcDefId == 0) throw new InvalidOperationException(r.RecName + " has no lifecycle");
            SetLifeCycle(r, r.LfcDefId, stateId);
        }

        internal long NextNumber(long schmId)
        {
            var n = Found(NumSchms.FirstOrDefault(s => s.Id == schmId), "Numbering scheme " + schmId);
            return n.Next++;
        }

        // ---------- snapshots ----------
        CatInfo ToCatInfo(long catId) => catId == 0 ? null : new CatInfo { CatId = catId, CatName = CatById(catId).Name };
        EntLfCyc ToLfc(IRec r) => r.LfcDefId == 0 ? null : new EntLfCyc { LfCycDefId = r.LfcDefId, LfCycStateId = r.StateId, LfCycStateName = StateById(r.StateId).Name, Consume = StateById(r.StateId).Released };

        internal Folder ToFolder(FolderRec f) => new Folder { Id = f.Id, ParId = f.ParId, Name = f.Name, FullName = FolderPath(f), IsLib = f.IsLib, Locked = f.Locked, Cat = ToCatInfo(f.CatId), LfCyc = ToLfc(f) };

        /// <summary>
        /// Only the fields set below are filled; others such as FileSize and the creation and
        /// check-in dates keep their default values, whereas the Vault server fills them for every
        /// file version.
        /// </summary>
        internal WsFile ToFile(FileRec f) => new WsFile
        {
            Id = f.Id, MasterId = f.MasterId, FolderId = f.FolderId, Name = f.Name, VerNum = f.VerNum, FileClass = f.FileClass, Hidden = f.Hidden,
            Locked = f.Locked, CheckedOut = f.CheckedOut, Comm = f.Comment, Cat = ToCatInfo(f.CatId),
            FileLfCyc = f.LfcDefId == 0 ? new FileLfCyc() : new FileLfCyc { LfCycDefId = f.LfcDefId, LfCycStateId = f.StateId, LfCycStateName = StateById(f.StateId).Name, Consume = StateById(f.StateId).Released },
        };

        internal long MaxCommitted(long masterId) => Items.Values.Where(i => i.MasterId == masterId && i.Committed).Max(i => i.Id);

        /// <summary>
        /// Only these fields are filled; fields such as Title, RevNum and the modification date
        /// stay at their defaults, unlike the items a Vault server returns.
        /// </summary>
        internal Item ToItem(ItemRec i) => new Item { Id = i.Id, MasterId = i.MasterId, RevId = i.RevId, MaxCommittedId = MaxCommitted(i.MasterId), ItemNum = i.Num, Locked = i.Locked, Cat = ToCatInfo(i.CatId), LfCyc = ToLfc(i) };
        /// <summary>
        /// Only Id, Num and Locked are filled; state, title and the other change-order fields that
        /// Vault returns stay empty here.
        /// </summary>
        internal ChangeOrder ToCo(CoRec c) => new ChangeOrder { Id = c.Id, Num = c.Num, Locked = c.Locked };
        internal CustEnt ToCust(CustRec c) => new CustEnt { Id = c.Id, CustEntDefId = c.DefId, Name = c.Name, Locked = c.Locked, Cat = ToCatInfo(c.CatId), LfCyc = ToLfc(c) };
        internal Cat ToCat(CatRec c) => new Cat { Id = c.Id, Name = c.Name, EntClassId = c.EntClassId };
        /// <summary>
        /// IsSys is not copied from the record, so every PropDef from this stub reports false there
        /// even for system definitions, unlike Vault, which flags its system properties.
        /// </summary>
        internal PropDef ToPropDef(PropDefRec d) => new PropDef { Id = d.Id, DispName = d.DispName, SysName = d.SysName, Typ = d.Typ };

        internal LfCycDef ToLfcDef(LfcDefRec d) => new LfCycDef
        {
            Id = d.Id, Name = d.Name, DispName = d.Name,
            StateArray = d.States.Select(s => new LfCycState { Id = s.Id, LfCycDefId = d.Id, Name = s.Name, DispName = s.Name }).ToArray(),
        };
    }

    // ---------- records ----------
    internal interface IRec
    {
        long CatId { get; set; }
        long LfcDefId { get; set; }
        long StateId { get; set; }
        string RecName { get; }
    }

    internal abstract class RecBase : IRec
    {
        public long Id;
        public bool Locked;
        public long CatId { get; set; }
        public long LfcDefId { get; set; }
        public long StateId { get; set; }
        public abstract string RecName { get; }
    }

    internal class FolderRec : RecBase
    {
        public long ParId; public string Name; public bool IsLib;
        public override string RecName => Name;
    }

    internal class FileRec : RecBase
    {
        public long MasterId, FolderId, CheckedOutBy; public string Name, Comment, CheckedOutPath; public byte[] Bytes;
        public int VerNum; public FileClassification FileClass; public bool Hidden, CheckedOut, Deleted;
        public override string RecName => Name;
        public FileRec Copy() => (FileRec)MemberwiseClone();
    }

    internal class ItemRec : RecBase
    {
        public long MasterId, RevId; public string Num; public bool Committed;
        public List<ItemFileAssoc> FileLinks = new List<ItemFileAssoc>();
        public List<Attmt> Attachments = new List<Attmt>();
        public List<long> BomChildMasters = new List<long>();
        public override string RecName => Num;
        public ItemRec Copy() => (ItemRec)MemberwiseClone();
    }

    internal class CoRec : RecBase
    {
        public string Num; public List<Tuple<string, long>> Assocs = new List<Tuple<string, long>>();
        public override string RecName => Num;
    }

    internal class CustRec : RecBase
    {
        public long DefId; public string Name;
        public override string RecName => Name;
    }

    internal class PropDefRec
    {
        public long Id; public string DispName, SysName; public DataType Typ; public bool IsSys; public object[] ListVals;
        public List<string> Classes = new List<string>();
        public EntClassCtntSrcPropCfg[] Cfgs = new EntClassCtntSrcPropCfg[0];
        public PropConstr[] Constrs = new PropConstr[0];
    }

    internal class CatRec { public long Id, LfCycDefId; public string Name, EntClassId; }
    internal class LfcStateRec { public long Id, DefId; public string Name; public bool Released; }
    internal class LfcDefRec { public long Id; public string Name; public List<LfcStateRec> States = new List<LfcStateRec>(); }
    internal class NumSchmRec { public long Id, Next; public string Name, Prefix; public int Digits; }
    internal class AssocRec { public long Par, Cld; }
    internal class UserRec { public long Id; public string Name, Password; public bool IsActive; }
    internal class GroupRec { public long Id; public string Name; public bool IsActive; public List<long> Members = new List<long>(); }
}
