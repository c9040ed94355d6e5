/*
 * Represents one named boolean item and converts it to and from an XElement with Name and Status
 * child elements. The Name setter enforces a non-empty name on every path that assigns it,
 * including the constructors and XML loading, though the parameterless constructor leaves Name
 * null until it is set.
 */
using System;
using System.Xml.Linq;

namespace DordaTo
{
    public class StatusItem
    {
        public StatusItem() { }
        public StatusItem(string Name, bool Status)
        {
            this.Name = Name;
            this.Status = Status;
        }

        /// <summary>
        /// A name-only item starts as false.
        /// </summary>
        public StatusItem(string Name)
            : this(Name, false) { }

        public StatusItem(XElement e)
        {
            XElement = e;
        }

        #region Properties
        private string _Name { get; set; }
        private bool _Status { get; set; }

        public string Name
        {
            get { return _Name; }
            set
            {
                // Null and empty names are rejected with different exception types.
                if (value == null)
                    throw new Exception("Az elem neve nem lehet null.");
                if (value == "")
                    throw new StatusCheckerException("Az elem neve nem lehet üres.");
                _Name = value;
            }
        }
        public bool Status
        {
            get { return _Status; }
            set { _Status = value; }
        }

        public static readonly string XRoot = "StatusItem";
        public static readonly string XName = "Name";
        public static readonly string XStatus = "Status";

        public XElement XElement
        {
            get { return this.GetXElement(); }
            set { Set(value); }
        }
        #endregion

        #region Private method
        private void Set(XElement e)
        {
            if (e.Name.ToString() != XRoot) throw new Exception("Az XElement nem megfelelő formátumú.");

            try
            {
                // A missing child makes Element return null, so Value throws
                // NullReferenceException, reported below as a format error; an empty name escapes
                // as the setter's StatusCheckerException.
                Name = e.Element(XName).Value;
                // Convert.ToBoolean accepts true or false in any letter case, matching the
                // lowercase values GetXElement writes; any other text throws FormatException.
                Status = Convert.ToBoolean(e.Element(XStatus).Value);
            }
            catch (NullReferenceException) { throw new Exception("Az XElement nem megfelelő formátumú."); }
            catch (FormatException) { throw new Exception("Az XElement Status elemének értéke nem boolean típusú."); }
        }
        #endregion

        #region Public methods
        public XElement GetXElement()
        {
            // Guards items built with the parameterless constructor, whose Name is still null.
            if (this.Name == null | this.Name == "")
                throw new Exception("Az elem neve még nem lett beállítva.");
            return new XElement(XRoot,
                new XElement(XName, this.Name),
                new XElement(XStatus, this.Status));
        }
        #endregion

        public override string ToString() { return Name; }
    }
}
