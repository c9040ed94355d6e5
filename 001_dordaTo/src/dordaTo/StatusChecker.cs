/*
 * Keeps a named list of uniquely named on/off items and derives one overall status from them: true
 * only when every item is true, or DefaultStatus when the list is empty. Each add, delete and
 * switch goes through a private helper that raises the matching item event. That event raiser then
 * calls CheckStatusChanged, which compares the recomputed status with the cached LastStatus and
 * raises StatusChanged only on a transition. The whole list can be written to and read from an
 * XElement whose children are the items' own XML forms. StatusCheckerEventArgs carries the
 * affected item, and StatusCheckerException reports rejected names and missing items.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Linq;

namespace DordaTo
{
    [DefaultEvent("StatusChanged")]
    [DefaultProperty("Name"), DefaultBindingProperty("Name")]
    public class StatusChecker : System.ComponentModel.Component
    {
        public StatusChecker()
        {
            InitializeComponent();
            // Seeds the cache so the first add or switch compares against the empty-list status,
            // which is DefaultStatus (false unless set).
            LastStatus = Status;
        }

        #region Properties
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public string Name { get; set; }

        // Setting it reseeds the cached overall status, which follows DefaultStatus while no
        // items are held.
        [Browsable(true)]
        public bool DefaultStatus { get { return _DefaultStatus; } set { _DefaultStatus = value; LastStatus = Status; } }

        /// <summary>
        /// Cached overall status from the last check; CheckStatusChanged compares against it so
        /// StatusChanged fires only on a real change.
        /// </summary>
        private bool LastStatus { get; set; }


        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool Status
        {
            get { return GetStatus(); }
            // Writes the value to every item, one by one; with no items nothing changes and no
            // event is raised.
            set { Switch(value); }
        }

        /// <summary>
        /// Element names written by GetXElement; Set checks the root name and reads the Name child
        /// by them.
        /// </summary>
        public static readonly string XRoot = "StatusChecker";
        public static readonly string XName = "Name";

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public XElement XElement
        {
            get { return GetXElement(); }
            set { Set(value); }
        }
        #endregion

        #region Indexer
        /// <summary>
        /// Reads or switches a single item by exact name; either way an unknown name throws
        /// StatusCheckerException.
        /// </summary>
        public bool this[string name]
        {
            get { return GetStatus(name); }
            set { Switch(name, value); }
        }
        #endregion

        #region Events
        public event EventHandler<StatusCheckerEventArgs> ItemAdded;
        public event EventHandler<StatusCheckerEventArgs> ItemDeleted;
        public event EventHandler<StatusCheckerEventArgs> ItemChanged;
        public event EventHandler<EventArgs> AllItemsDeleted;
        public event EventHandler<EventArgs> StatusChanged;
        #endregion

        #region Private methods
        private void CheckStatusChanged()
        {
            // Status is recomputed from the items here. Example: items a=true, b=true leave a
            // cached true; switching b to false raises ItemChanged, then this finds false and
            // raises StatusChanged once.
            if (LastStatus != Status)
            {
                LastStatus = Status;
                OnStatusChanged();
            }
        }
        #endregion

        #region Virtual methods
        // a leszármaztatott osztályok felülírhatják a metódusokat
        protected virtual void OnItemAdded(StatusItem item) {
            // Handlers run before the overall status is rechecked, so during ItemAdded no
            // StatusChanged for this add has fired yet.
            ItemAdded?.Invoke(this, new StatusCheckerEventArgs(item));
            CheckStatusChanged();
        }

        protected virtual void OnItemDeleted(StatusItem item)
        {
            ItemDeleted?.Invoke(this, new StatusCheckerEventArgs(item));
            CheckStatusChanged();
        }

        protected virtual void OnItemChanged(StatusItem item)
        {
            ItemChanged?.Invoke(this, new StatusCheckerEventArgs(item));
            CheckStatusChanged();
        }

        protected virtual void OnAllItemsDeleted()
        {
            AllItemsDeleted?.Invoke(this, new EventArgs());
            CheckStatusChanged();
        }

        protected virtual void OnStatusChanged() {
            StatusChanged?.Invoke(this, new EventArgs());
        }
        #endregion

        #region Public methods
        public void Add(string Name, bool Status)
        {
            StatusItem item = new StatusItem(Name, Status);
            this.Add(item);
        }

        public void Add(string Name)
        {
            // The new item's status is whatever DefaultStatus holds at the time of the call.
            this.Add(Name, this.DefaultStatus);
        }

        public void Add(StatusItem item)
        {
            // Checks run in this order, and the item is stored and ItemAdded raised only when all
            // pass; names must be non-empty and unique under exact, case-sensitive comparison.
            if (item == null)
                throw new Exception("Az elem nem lehet null.");
            if (item.Name == null)
                throw new StatusCheckerException("Az elem neve nem lehet null.", item);
            if (item.Name == "")
                throw new StatusCheckerException("Az elem neve nem lehet üres.", item);
            if (this.IndexOf(item.Name) != -1)
                throw new StatusCheckerException(string.Format("A[z] {0} nevü elem már szerepel a tárolóban.", item.Name));

            // Items keep insertion order, which is also their order in the XML output.
            _Items.Add(item);
            OnItemAdded(item);
        }

        public void Delete(string Name)
        {
            this.Delete(this._Items[this.IndexOf(Name)]);
        }

        public void Delete(StatusItem item)
        {
            if (item.Name == null)
                throw new StatusCheckerException("Az elem nem lehet null.", item);
            // The item is found by name, so a different instance with the same name removes the
            // stored item, and ItemDeleted is raised for the stored item.
            int i = this.IndexOf(item.Name);
            if (i == -1)
                throw new StatusCheckerException(string.Format("A[z] {0} nevü elem nem szerepel a tárolóban.", item.Name));

            item = _Items[i];
            _Items.Remove(item);
            OnItemDeleted(item);
            // Removing the last item raises AllItemsDeleted as well, after ItemDeleted; the
            // overall status then falls back to DefaultStatus.
            if (_Items.Count == 0)
                OnAllItemsDeleted();
        }

        public void DeleteAll()
        {
            // No ItemDeleted is raised per item, and AllItemsDeleted fires even when the list was
            // already empty.
            _Items.Clear();
            this.OnAllItemsDeleted();
        }
        #endregion

        #region Component Designer generated code
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
        #endregion
        #endregion

        #region Private methods
        private int IndexOf(string Name)
        {
            // Linear search with ordinal string equality; returns -1 when no item matches.
            for (int i = 0; i < _Items.Count; i++)
                if (_Items[i].Name == Name)
                    return i;
            return -1;
        }

        private void Switch(StatusItem item, bool NewStatus)
        {
            // Only a real change is written and reported, so setting an item to its current status
            // raises nothing.
            if (item.Status != NewStatus)
            {
                item.Status = NewStatus;
                OnItemChanged(item);
            }
        }

        private void Switch(string Name, bool NewStatus)
        {
            int i = IndexOf(Name);
            if (i == -1)
                throw new StatusCheckerException(string.Format("A[z] {0} nevü elem nem szerepel a tárolóban.", Name));
            Switch(_Items[i], NewStatus);
        }

        private void Switch(bool Status)
        {
            // Each item raises its own ItemChanged and the overall check runs after each, so
            // StatusChanged fires at the first switch that flips it. Example: from a=true, b=true,
            // setting false fires it after a; from a=false, b=false, setting true fires it after
            // b.
            foreach (StatusItem item in _Items)
            {
                Switch(item, Status);
            }
        }

        private bool GetStatus(string Name)
        {
            int i = IndexOf(Name);
            if (i == -1)
                throw new StatusCheckerException(string.Format("A[z] {0} nevü elem nem szerepel a tárolóban.", Name));
            return _Items[i].Status;
        }

        private bool GetStatus()
        {
            // With an empty set, DefaultStatus decides; toggling DefaultStatus then changes Status
            // without raising StatusChanged, and its setter reseeds the cached status.
            if (_Items.Count < 1)
                return DefaultStatus;
            // Returns false at the first false item, so the result is a logical AND over all
            // items.
            foreach (StatusItem item in _Items)
            {
                if (!item.Status)
                    return false;
            }
            return true;
        }

        private void Set(XElement element)
        {
            // Only the root name is checked; items in the element are added to those already held
            // rather than replacing them.
            if (element.Name.ToString() != XRoot) throw new Exception("Az XElement nem megfelelő formátumú.");

            try
            {
                // A missing Name child makes Element return null, and the resulting
                // NullReferenceException is swallowed, so Name keeps its current value.
                Name = element.Element(XName).Value;
            }
            catch (NullReferenceException) { }

            foreach (XElement itemElement in element.Elements(StatusItem.XRoot)) {
                StatusItem item = new StatusItem(itemElement);
                // Goes through Add, so a duplicate name throws after earlier items were already
                // added and their events raised.
                this.Add(item);
            }
        }

        private XElement GetXElement()
        {
            // A null Name still produces an empty Name child, which Set later reads back as an
            // empty string.
            XElement root = new XElement(XRoot,
                new XElement(XName, Name));
            foreach (StatusItem item in _Items)
            {
                root.Add(item.XElement);
            }
            return root;
        }
        #endregion

        #region Private fields
        /// <summary>
        /// Backing list for every operation; Add keeps the names in it unique.
        /// </summary>
        private List<StatusItem> _Items = new List<StatusItem>();
        private bool _DefaultStatus;
        #endregion
    }

    public class StatusCheckerEventArgs : EventArgs
    {
        public StatusCheckerEventArgs(StatusItem item)
        {
            _Item = item;
        }

        private StatusItem _Item { get; set; }
        public StatusItem Item { get { return _Item; } }
    }

    [Serializable]
    public class StatusCheckerException : Exception
    {
        public StatusCheckerException(string message) : base(message) { }
        public StatusCheckerException(string message, Exception inner) : base(message, inner) { }
        protected StatusCheckerException(
          System.Runtime.Serialization.SerializationInfo info,
          System.Runtime.Serialization.StreamingContext context)
            : base(info, context) { }

        /// <summary>
        /// Item is set only by this constructor; the other constructors leave it null.
        /// </summary>
        public StatusCheckerException(string message, StatusItem item) : base(message)
        {
            Item = item;
        }

        public StatusItem Item { get; private set; }
    }
}
