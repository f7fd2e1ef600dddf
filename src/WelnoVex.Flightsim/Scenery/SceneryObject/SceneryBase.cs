using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using System.Windows.Forms;
using WelnoVex.General;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;


namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    public class SceneryBase : IComparable, IDisposable
    {
        #region Constructor --------------------------------------------------------
        public SceneryBase()
        {
        }

        /// <summary>
        /// Unlike the subclass constructors here, null as well as empty falls back to the type
        /// name, so type must be set before this is called.
        /// </summary>
        protected void Constructor(string objectName)
        {
            if (!string.IsNullOrEmpty(objectName))
            {
                name = objectName;
            }
            else
            {
                name = type.ToString();
            }
        }
        #endregion

        #region Events and Delegates -----------------------------------------------
        private EventHandler<SceneryObjectChangedEventArgs> objectChanged;
        /// <summary>
        /// Notifies the parent that this object has changed.
        /// </summary>
        public event EventHandler<SceneryObjectChangedEventArgs> SceneryObjectChanged
        {
            // Add and remove lock on the instance, so concurrent subscribe and unsubscribe calls
            // do not lose handlers.
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { objectChanged += value; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { objectChanged -= value; }
        }

        private EventHandler<SceneryObjectErrorArgs> objectError;
        /// <summary>
        /// Notifies the parent that an error has occurred in the object
        /// </summary>
        public event EventHandler<SceneryObjectErrorArgs> SceneryObjectError
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { objectError += value; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { objectError -= value; }
        }


        /// <summary>
        /// Notifies the parent of the object that this object has changed
        /// Based on MSDN model for notification
        /// </summary>
        public virtual void OnObjectChange(ObjectChangedType changeType)
        {
            SceneryObjectChangedEventArgs e = new SceneryObjectChangedEventArgs();
            e.ChangeType = changeType;
            // The handler is read at the null check and again at the call, so a handler removed
            // between the two would throw.

            if (objectChanged != null)
            {
                objectChanged(this, e);
            }
        }

        /// <summary>
        /// Notifies the parent that an error has occurred in the object
        /// </summary>
        public virtual void OnSceneryObjectError(string message, Exception ex)
        {
            SceneryObjectErrorArgs e = new SceneryObjectErrorArgs();
            e.Message = message;
            e.Ex = ex;

            // With no subscribers the error is dropped; nothing is thrown or recorded here.
            if (objectError != null)
            {
                objectError(this, e);
            }
        }
        #endregion

        #region Public and Protected Methods ---------------------------------------
        public virtual SceneryBase AddItem(string type)
        {
            // The type string serves both as the factory type and as the new object's name, with
            // ByteArray.Empty, offset 0 and this object as parent.
            SceneryBase thisItem = ObjectFactory.New(type, type, ByteArray.Empty, 0, this);
            items.Add(thisItem); //Temporarily Add Item and return it

            return thisItem;
        }

        public virtual bool RemoveItem(SceneryBase item)
        {
            bool Success = false;
            // Returns false and changes nothing when the item is not a direct child; grandchildren
            // are not searched.
            if (items.Contains(item) == true)
            {
                items.Remove(item);
                Success = true;
            }
            return Success;
        }

        public virtual void ChangeItem(Guid instance)
        {
        }

        public virtual string DisplayText(PrintTextType textType)
        {
            switch (textType)
            {
                case PrintTextType.Bgl:
                    return printBglFormat();
                case PrintTextType.XML:
                    XMLFormat xmlFormat = new XMLFormat();
                    return xmlFormat.Format(Code(FSVersion.FSX, FileType.XML), 3);
                case PrintTextType.SDE:
                    XMLFormat xmlFormatsde = new XMLFormat();
                    return xmlFormatsde.Format(Code(FSVersion.FSX, FileType.SDE), 3);
                default:
                    return string.Empty;
            }
        }

        public virtual void UpdateLocation(double lat, double lon, double alt, double head)
        {
            latitude.Decimal = lat;
            longitude.Decimal = lon;
            altitude.Meters = alt;
            heading = head;
        }

        /// <summary>
        /// Rebuilds items in the comma separated treeOrder sequence, name sorted within each type.
        /// A child whose type is not listed in treeOrder is kept after the listed ones, and a type
        /// listed twice adds its children twice.
        /// </summary>
        private void orderList()
        {
            List<SceneryBase> orderedList = new List<SceneryBase>();
            if (treeOrder.Length > 0 && items.Count > 0)
            {
                string[] listorder = treeOrder.Split(',');

                // Sorting by name first, through CompareTo(object), leaves the children of each
                // listed type in name order, because the inner loop keeps the order of items.
                items.Sort();
                foreach (string listItem in listorder)
                {
                    foreach (SceneryBase item in items)
                    {
                        // Entries are trimmed, so "A, B" matches the same as "A,B"; the match is
                        // an exact, case-sensitive comparison with the enum name text.
                        if (listItem.Trim() == item.Type.ToString())
                        {
                            orderedList.Add(item);
                        }
                    }
                }
                foreach (SceneryBase item in items)
                {
                    if (!orderedList.Contains(item)) orderedList.Add(item);
                }

                // items is refilled in place rather than replaced, so any caller holding the list
                // from Items or ListAll sees the new order.
                items.Clear();

                foreach (SceneryBase item in orderedList)
                {
                    items.Add(item);
                }
            }
        }

        public virtual string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            // instanceID keeps objects distinguishable in this output even when their names
            // repeat.
            xml.Attribute("sdeName", name, false);
            xml.Attribute("sdeComment", comment, true);
            xml.Attribute("sdeInstance", instanceID.ToString(), false);
            return xml.Output;
        }

        public virtual ObjectDraw Draw()
        {
            return new ObjectDraw();
        }

        public virtual void Decompile(byte[] rawdata)
        {
            // All four overloads ignore their extra parameter and do the same base work, and
            // subclasses override the ones they need.
            baseDecompiles(rawdata);
        }
        public virtual void Decompile(byte[] rawdata, string param)
        {
            baseDecompiles(rawdata);
        }

        public virtual void Decompile(byte[] rawdata, double param)
        {
            baseDecompiles(rawdata);
        }

        public virtual void Decompile(byte[] rawdata, int param)
        {
            baseDecompiles(rawdata);
        }

        private void baseDecompiles(byte[] rawdata)
        {
            RawData = rawdata;
            // bglID takes the first two bytes and recordSize the whole array length, so a subclass
            // that reads its own size from the bytes still reports the array length through
            // RecordSize.
            bglID = BitConverter.ToInt16(rawdata, 0);
            recordSize = rawdata.Length;
        }

        public override string ToString()
        {
            return type + ": " + name;
        }

        protected virtual void loadChildren()
        {
        }

        protected void addOffset(string name, int offset, DataType dataType)
        {
            FSBglProperty newProp = new FSBglProperty(name, offset, dataType, RawData, -1, -1);
            offsets.Add(name, newProp);
        }

        protected void addOffset(string name, int offset, DataType dataType, int startBit, int endBit)
        {
            FSBglProperty newProp = new FSBglProperty(name, offset, dataType, RawData, startBit, endBit);
            offsets.Add(name, newProp);
        }

        protected void addOffset(string name, int offset, DataType dataType, byte[] rawdata)
        {
            // String properties carry their own byte slice instead of the stored record.
            if (dataType != DataType.String)
            {
                throw (new Exception("Only Use For Strings"));
            }
            FSBglProperty newProp = new FSBglProperty(name, offset, dataType, rawdata);
            offsets.Add(name, newProp);
        }

        protected virtual string printBglFormat()
        {
            StringBuilder builder = new StringBuilder();
            // The column widths are 21 for the name, 6 for the offset, 12 for the data type and 6
            // for the bits, which add up to the 45 spaces used on continuation lines below.
            builder.Append(FSFormat.Pad("Name", 21, " ") + "Ofs   " + FSFormat.Pad("DataType", 12, " ") + "Bits" + "  | " + "Data" + Environment.NewLine +
                           "======================================================" + Environment.NewLine);
            foreach (KeyValuePair<string, FSBglProperty> offs in offsets)
            {
                FSBglProperty value = offs.Value;
                string bitRange = "      ";
                if (value.StartBit != -1)
                {
                    // The bits print as two two-digit numbers, so start 3 and end 7 give "03 07 ",
                    // the same six characters as the blank.
                    bitRange = value.StartBit.ToString("00 ") + value.EndBit.ToString("00 ");
                }

                StringBuilder myData = new StringBuilder("| ");
                string[] hexBytes = BitConverter.ToString(value.RawData).Split('-');
                int byteperloop = 4;
                // Bytes print four to a line, so six bytes print as "| 01 02 03 04 " and then a
                // continuation line "| 05 06 ". No break follows the final byte, even when the
                // count is a multiple of four.
                for (int j = 1; j <= hexBytes.Length; j++)
                {
                    myData.Append(string.Format("{0} ", hexBytes[j - 1]));
                    if (((j % byteperloop) == 0) && (j < hexBytes.Length))
                    {
                        myData.Append(Environment.NewLine + "                                             | ");
                    }
                }

                // The {1:000   } pattern pads the offset to three digits followed by three spaces,
                // so offset 12 prints as "012   ".
                builder.Append(string.Format("{0}{1:000   }{2}{3}{4}" + Environment.NewLine, FSFormat.Pad(value.Name, 21, " "), value.Offset, FSFormat.Pad(value.DataType.ToString(), 12, " "), bitRange, myData));
            }

            return builder.ToString();
        }

        public string Children(FSVersion compileVersion)
        {
            StringBuilder builder = new StringBuilder();
            foreach (FSObjectMetaData item in children)
            {
                // Child types whose MinimumVersion is above the version's numeric value are left
                // out.
                if (item.MinimumVersion <= (int)compileVersion)
                {
                    builder.Append(item.Type.ToString() + ",");
                }
            }
            string myChildren = builder.ToString();
            // This drops the trailing comma, and with no qualifying types the result is empty.
            if (myChildren.Length > 0)
            {
                myChildren = myChildren.Substring(0, myChildren.Length - 1);
            }
            return myChildren;
        }


        public List<SceneryBase> List(string thisType)
        {
            return list(thisType);
        }

        public List<SceneryBase> List(SceneryObjectType thisType)
        {
            return list(thisType.ToString());
        }

        [Browsable(false)]
        public List<SceneryBase> ListAll
        {
            // Returns the live list, not a copy, so changes made through it affect the tree.
            get { return items; }
        }

        private List<SceneryBase> list(string thisType)
        {
            List<SceneryBase> list = new List<SceneryBase>();
            foreach (SceneryBase item in items)
            {
                // Matching compares the enum name text exactly, so both List overloads give the
                // same result for the same type.
                if (item.Type.ToString() == thisType)
                {
                    list.Add(item);
                }
            }
            return list;
        }
        #endregion

        #region Implement IDisposable ----------------------------------------------
        // Implement IDisposable.
        protected bool disposed = false;	//Disposal has been called (true) or not (false)

        //Implement IDisposable.
        public void Dispose()
        {
            dispose(true);
            GC.SuppressFinalize(this);
        }

        //Dispose Method
        protected virtual void dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!this.disposed)
            {
                // If disposing equals true, dispose all managed resources.
                if (disposing)
                {
                    // Dispose managed resources.
                    rawBytes = null;
                    // Children are disposed depth first before items and parent are cleared, so
                    // disposing a root releases its whole subtree.
                    foreach (SceneryBase baseObject in this.Items)
                    {
                        baseObject.Dispose();
                    }
                    items = null;
                    parent = null;
                }
            }
            // The flag is set on either path, so once Dispose has run the managed branch never
            // runs again.
            this.disposed = true;
        }


        //Compare
        public virtual int CompareTo(object obj)
        {
            // The cast makes comparison with anything other than a SceneryBase throw
            // InvalidCastException. Ordering is String.Compare on names, which is what items.Sort
            // in orderList relies on.
            SceneryBase si = (SceneryBase)obj;
            return String.Compare(name, si.Name);
        }

        public virtual int CompareTo(SceneryBase obj, SceneryObjectComparer.ComparisonType compareType)
        {
            switch (compareType)
            {
                // Offset compares the offset values, while Alpha and any other value compare by
                // name.
                case SceneryObjectComparer.ComparisonType.Offset:
                    return Offset.CompareTo(obj.Offset);
                case SceneryObjectComparer.ComparisonType.Alpha:
                    return name.CompareTo(obj.Name);
                default:
                    return name.CompareTo(obj.Name);
            }
        }


        #endregion

        #region Public Properties --------------------------------------------------
        [Browsable(false)]
        public string TreeOrder
        {
            get { return treeOrder; }
            set { treeOrder = value; }
        }

        [Browsable(false)]
        public FSBoundingBox BoundingBox
        {
            get {
                return boundingBox;
            }
            set {
                boundingBox = value;
            }
        }

        [Browsable(false)]
        [Category("Object")]
        public bool CanCompile
        {
            get { return canCompile; }
        }

        [Browsable(false)]
        public TreeNode Tree
        {
            get
            {
                // Each read builds a new node tree by recursing through every child's Tree, and
                // the Tag points each node back to its object.
                TreeNode node = new TreeNode(name);
                node.Tag = this;
                if (items.Count > 0)
                {
                    // For sortable objects, reading Tree reorders items in place as a side effect.
                    if (isSortable == true)
                    {
                        orderList();
                    }
                    foreach (SceneryBase prop in items)
                    {
                        node.Nodes.Add(prop.Tree);
                    }
                }
                return node;
            }
        }


        [Browsable(false)]
        public List<SceneryBase> Items
        {
            get { return items; }
            set { items = value; }
        }

        [Category("Object")]
        public string InstanceID
        {
            get
            {
                // The Guid is assigned once when the object is created and stays fixed for its
                // life.
                return instanceID.ToString();
            }
        }

        [Description("Name of Object")]
        [Category("Object")]
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        [Description("Free Text comment for this Object")]
        [Category("Object")]
        public string Comment
        {
            get { return comment; }
            set { comment = value; }
        }

        [Description("Type of Object")]
        [Category("Object")]
        [ReadOnly(true)]
        public SceneryObjectType Type
        {
            get { return type; }
            set { type = value; }
        }

        [Browsable(false)]
        [Category("Debug")]
        public int BglID
        {
            get { return bglID; }
        }

        [Description("Compiler used for this object")]
        [Category("Object")]
        public FSCompiler Compiler
        {
            get { return compiler; }
        }

        [Description("Physical size of the object record in the bgl file")]
        [ReadOnly(true)]
        [Browsable(true)]
        [Category("Debug")]
        public int RecordSize
        {
            get { return recordSize; }
            set { recordSize = value; }
        }

        [ReadOnly(true)]
        [Category("Debug")]
        public int Offset
        {
            get { return offset; }
            set { offset = value; }
        }


        [Browsable(false)]
        public byte[] RawData
        {
            get { return rawBytes; }
            set { rawBytes = value; }
        }

        [Browsable(false)]
        public List<FSObjectMetaData> ChildTypes
        {
            get { return children; }
        }

        [Browsable(false)]
        public SceneryBase Parent
        {
            get { return parent; }
            set { parent = value; }
        }

        [Category("Object")]
        public string ParentName
        {
            get { return parent.Name; }
        }
        #endregion

        #region Protected member variables -----------------------------------------
        protected byte[] rawBytes;
        protected string name;
        protected string comment = string.Empty;
        protected SceneryObjectType type;
        protected SceneryBase parent;
        protected int recordSize;
        protected FSCompiler compiler;
        protected bool canCompile;
        protected int bglID;
        protected List<FSObjectMetaData> children = new List<FSObjectMetaData>();
        protected Dictionary<string, FSBglProperty> offsets = new Dictionary<string, FSBglProperty>();
        protected List<SceneryBase> items = new List<SceneryBase>();
        /// <summary>
        /// Empty by default, which makes orderList do nothing.
        /// </summary>
        protected string treeOrder = string.Empty;
        protected double heading = 0.0;
        protected int offset = 0;
        protected Guid instanceID = Guid.NewGuid();
        /// <summary>
        /// Off by default, so Tree keeps children in insertion order unless a subclass turns it on.
        /// </summary>
        protected bool isSortable = false;
        protected FSAltitude altitude = new FSAltitude();
        protected FSLatitude latitude = new FSLatitude();
        protected FSLongitude longitude = new FSLongitude();
        protected FSBoundingBox boundingBox = new FSBoundingBox();
        #endregion
    }
}
