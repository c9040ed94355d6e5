// Stand-in for the Vault web-service data types (Autodesk.Connectivity.WebServices): the plain records
// and enums that the project's files read and pass. Each object is a snapshot that the in-memory vault
// (StandInVault.cs) builds from what it keeps; changing one changes nothing in the vault.
using System;

namespace Autodesk.Connectivity.WebServices
{
    public enum DataType { String, Numeric, Bool, DateTime, Image }
    public enum FileClassification { None, DesignDocument, DesignVisualization }
    public enum FileAssociationTypeEnum { None, Dependency, Attachment, All }
    public enum AssociationType { None, Dependency, Attachment }
    public enum DesignVisualizationAttachmentStatus { None, SystemControlled, UserControlled }
    public enum CheckoutFileOptions { None, Master }
    public enum NumSchmType { Activated, All }
    public enum ItemFileLnkTypOpt { Primary, PrimarySub, Secondary, SecondarySub, StandardComponent, Tertiary }

    public class CatInfo
    {
        public long CatId { get; set; }
        public string CatName { get; set; }
    }

    /// <summary>Lifecycle of a folder, item or custom object; Consume is set in a released state.</summary>
    public class EntLfCyc
    {
        public long LfCycDefId { get; set; }
        public long LfCycStateId { get; set; }
        public string LfCycStateName { get; set; }
        public bool Consume { get; set; }
    }

    /// <summary>Lifecycle of a file; a file without one has LfCycDefId 0.</summary>
    public class FileLfCyc
    {
        public long LfCycDefId { get; set; }
        public long LfCycStateId { get; set; }
        public string LfCycStateName { get; set; }
        public bool Consume { get; set; }
    }

    public class Folder
    {
        public long Id { get; set; }
        public long ParId { get; set; }
        public string Name { get; set; }
        public string FullName { get; set; }
        public bool IsLib { get; set; }
        public bool Locked { get; set; }
        public CatInfo Cat { get; set; }
        public EntLfCyc LfCyc { get; set; }
    }

    public class File
    {
        public long Id { get; set; }
        public long MasterId { get; set; }
        public long FolderId { get; set; }
        public string Name { get; set; }
        public int VerNum { get; set; }
        public FileClassification FileClass { get; set; }
        public bool Hidden { get; set; }
        public bool Locked { get; set; }
        public bool CheckedOut { get; set; }
        public string Comm { get; set; }
        public CatInfo Cat { get; set; }
        public FileLfCyc FileLfCyc { get; set; }
    }

    public class Item
    {
        public long Id { get; set; }
        public long MasterId { get; set; }
        public long RevId { get; set; }
        public long MaxCommittedId { get; set; }
        public string ItemNum { get; set; }
        public bool Locked { get; set; }
        public CatInfo Cat { get; set; }
        public EntLfCyc LfCyc { get; set; }
    }

    public class ChangeOrder
    {
        public long Id { get; set; }
        public string Num { get; set; }
        public bool Locked { get; set; }
    }

    public class CustEnt
    {
        public long Id { get; set; }
        public long CustEntDefId { get; set; }
        public string Name { get; set; }
        public bool Locked { get; set; }
        public CatInfo Cat { get; set; }
        public EntLfCyc LfCyc { get; set; }
    }

    public class CustEntDef
    {
        public long Id { get; set; }
        public string Name { get; set; }
        public string DispName { get; set; }
    }

    public class Cat
    {
        public long Id { get; set; }
        public string Name { get; set; }
        public string EntClassId { get; set; }
    }

    public class LfCycState
    {
        public long Id { get; set; }
        public long LfCycDefId { get; set; }
        public string Name { get; set; }
        public string DispName { get; set; }
    }

    public class LfCycDef
    {
        public long Id { get; set; }
        public string Name { get; set; }
        public string DispName { get; set; }
        public LfCycState[] StateArray { get; set; }
    }

    public class NumSchm
    {
        public long SchmID { get; set; }
        public string Name { get; set; }
    }

    public class RevDef
    {
        public long Id { get; set; }
        public string DispName { get; set; }
    }

    public class RevDefInfo
    {
        public RevDef[] RevDefArray { get; set; }
    }

    /// <summary>
    /// Unlike the library's generated PropDef, which keeps default reference equality, this stub
    /// compares definitions by Id. Dictionaries or lookups keyed on PropDef that match here can
    /// therefore miss against two separately fetched copies from a real vault.
    /// </summary>
    public class PropDef
    {
        public long Id { get; set; }
        public string DispName { get; set; }
        public string SysName { get; set; }
        public DataType Typ { get; set; }

        // Definitions are snapshots; two snapshots of one definition are the same key.
        public override bool Equals(object obj) => obj is PropDef other && other.Id == Id;
        public override int GetHashCode() => Id.GetHashCode();
    }

    public class EntClassCtntSrcPropCfg { }
    public class PropConstr { }

    public class PropDefInfo
    {
        public PropDef PropDef { get; set; }
        public object[] ListValArray { get; set; }
        public EntClassCtntSrcPropCfg[] EntClassCtntSrcPropCfgArray { get; set; }
        public PropConstr[] PropConstrArray { get; set; }
    }

    public class PropInst
    {
        public long EntityId { get; set; }
        public long PropDefId { get; set; }
        public object Val { get; set; }
        public DataType ValTyp { get; set; }
    }

    public class PropInstParam
    {
        public long PropDefId { get; set; }
        public object Val { get; set; }
    }

    public class PropInstParamArray
    {
        public PropInstParam[] Items { get; set; }
    }

    public class JobParam
    {
        public string Name { get; set; }
        public string Val { get; set; }
    }

    public class Lnk
    {
        public long Id { get; set; }
        public long ParentId { get; set; }
        public long ToEntId { get; set; }
        public string EntClassId { get; set; }
    }

    public class FileAssoc
    {
        public File ParFile { get; set; }
        public File CldFile { get; set; }
        public AssociationType Typ { get; set; }
    }

    public class FileAssocArray
    {
        public FileAssoc[] FileAssocs { get; set; }
    }

    public class FileAssocParam
    {
        public long CldFileId { get; set; }
        public AssociationType Typ { get; set; }
    }

    public class ByteArray
    {
        public byte[] Bytes { get; set; }
    }

    public class ItemAssoc
    {
        public long ParItemID { get; set; }
        public long CldItemID { get; set; }
    }

    public class ItemFileAssoc
    {
        public long ParItemId { get; set; }
        public long CldFileId { get; set; }
        public ItemFileLnkTypOpt Typ { get; set; }
    }

    public class Attmt
    {
        public long FileId { get; set; }
        public bool Pin { get; set; }
    }

    public class ItemAttmt
    {
        public long ItemId { get; set; }
        public Attmt[] AttmtArray { get; set; }
    }

    /// <summary>The entities of one class associated with one change order.</summary>
    public class ChangeOrderAssocArray
    {
        public long ChangeOrderId { get; set; }
        public string EntClassId { get; set; }
        public long[] EntIdArray { get; set; }
    }

    public class ProductRestric
    {
        public string Code { get; set; }
    }

    public class User
    {
        public long Id { get; set; }
        public string Name { get; set; }
        public bool IsActive { get; set; }
    }

    public class Group
    {
        public long Id { get; set; }
        public string Name { get; set; }
        public bool IsActive { get; set; }
    }
}
