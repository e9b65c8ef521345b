/*
 * Wraps one DataSet and exposes its settings, its table and relation collections, change tracking,
 * merging, and XML input and output. Enums are converted to ints, tables and relations to proxies,
 * and byte arrays to memory streams. Tables and relations are found by name or index and handed
 * back as fresh proxies each time. A caller-supplied IDataSetEvents sink is attached through
 * EventHandler. This subscribes private handlers to the DataSet's merge-failed and
 * collection-change events, which forward each event as an action code plus a table or relation
 * name. The finalizer detaches the sink and disposes the DataSet.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Runtime.InteropServices;
using System.Globalization;
using System.IO;

namespace IxneTro.Data
{
    [Guid("B344D002-76CE-446C-8EF9-4DBC86127E15")]
    public class DataSetProxy : MarshalByRefObject, IDataSetProxy
    {
        /// <summary>
        /// Set once by a constructor, to either the DataSet passed in or a new empty one.
        /// </summary>
        private DataSet m_DataSet = null;
        private IDataSetEvents m_EventHandler = null;
        /// <summary>
        /// Each forwarding delegate is created on first subscription and then reused for every
        /// later attach and detach.
        /// </summary>
        private MergeFailedEventHandler m_OnMergeFailed = null;
        private System.ComponentModel.CollectionChangeEventHandler m_OnTablesChanging = null;
        private System.ComponentModel.CollectionChangeEventHandler m_OnTablesChanged = null;
        private System.ComponentModel.CollectionChangeEventHandler m_OnRelationsChanged = null;

        /// <summary>
        /// Initializes a new instance of the DataSetProxy class
        /// </summary>
        public DataSetProxy(DataSet ds)
        {
            m_DataSet = ds;
        }
        ~DataSetProxy()
        {
            // Setting EventHandler to null unsubscribes the forwarding handlers before the DataSet
            // is disposed.
            EventHandler = null;
            if (m_DataSet != null) m_DataSet.Dispose();
        }
        public DataSetProxy()
        {
            m_DataSet = new DataSet();
        }
        public object DataSet {
            get { return m_DataSet; }
        }
        public IDataSetEvents EventHandler {
            get { return m_EventHandler; }
            set {
                // Assigning the sink that is already in place does nothing, so the handlers are
                // never subscribed twice.
                if (m_EventHandler == value) return;
                // Detaches from the previous sink first. Each delegate is removed only if it was
                // ever created.
                if (m_EventHandler != null)
                {
                    if (m_OnMergeFailed != null) m_DataSet.MergeFailed -= m_OnMergeFailed;
                    if (m_OnTablesChanging != null) m_DataSet.Tables.CollectionChanging -= m_OnTablesChanging;
                    if (m_OnTablesChanged != null) m_DataSet.Tables.CollectionChanged -= m_OnTablesChanged;
                    if (m_OnRelationsChanged != null) m_DataSet.Relations.CollectionChanged -= m_OnRelationsChanged;
                }
                m_EventHandler = value;
                // Subscriptions are added only for a non-null sink. Assigning null leaves the
                // DataSet with no forwarding handlers.
                if (m_EventHandler != null)
                {
                    if (m_OnMergeFailed == null) m_OnMergeFailed = new MergeFailedEventHandler(DoMergeFailed);
                    m_DataSet.MergeFailed += m_OnMergeFailed;
                    if (m_OnTablesChanging == null) m_OnTablesChanging = new System.ComponentModel.CollectionChangeEventHandler(DoTablesChanging);
                    m_DataSet.Tables.CollectionChanging += m_OnTablesChanging;
                    if (m_OnTablesChanged == null) m_OnTablesChanged = new System.ComponentModel.CollectionChangeEventHandler(DoTablesChanged);
                    m_DataSet.Tables.CollectionChanged += m_OnTablesChanged;
                    if (m_OnRelationsChanged == null) m_OnRelationsChanged = new System.ComponentModel.CollectionChangeEventHandler(DoRelationsChanged);
                    m_DataSet.Relations.CollectionChanged += m_OnRelationsChanged;
                }
            }
        }
        public string Name {
            get { return m_DataSet.DataSetName; }
            set { m_DataSet.DataSetName = value; }
        }
        public bool CaseSensitive {
            get { return m_DataSet.CaseSensitive; }
            set { m_DataSet.CaseSensitive = value; }
        }
        public bool EnforceConstraints {
            get { return m_DataSet.EnforceConstraints; }
            set { m_DataSet.EnforceConstraints = value; }
        }
        public bool HasErrors {
            get { return m_DataSet.HasErrors; }
        }
        public string Locale {
            get { return m_DataSet.Locale.Name; }
            // The locale is exchanged as a culture name such as en-US. The setter builds a
            // CultureInfo from the name, which throws for a name the runtime does not recognise.
            set { m_DataSet.Locale = new CultureInfo(value); }
        }
        public string Namespace {
            get { return m_DataSet.Namespace; }
            set { m_DataSet.Namespace = value; }
        }
        public string Prefix {
            get { return m_DataSet.Prefix; }
            set { m_DataSet.Prefix = value; }
        }
        public object get_ExtendedProperty(object Key) {
            return m_DataSet.ExtendedProperties[Key];
        }
        public void set_ExtendedProperty(object Key, object Value) {
            m_DataSet.ExtendedProperties[Key] = Value;
        }
        public int TableCount
        { get { return m_DataSet.Tables.Count; } }
        public bool TableExists(string TableName)
        {
            // The name indexer yields null rather than throwing when no table matches, and this
            // test relies on that.
            return m_DataSet.Tables[TableName] != null;
        }
        public IDataTableProxy get_Table(int Index)
        {
            // The index lookup throws for an out-of-range index, unlike get_TableByName, which
            // returns null for an unknown name.
            return new DataTableProxy(m_DataSet.Tables[Index]);
        }
        public IDataTableProxy get_TableByName(string TableName)
        {
            DataTable dt = m_DataSet.Tables[TableName];
            if(dt != null) return new DataTableProxy(dt);
            return null;
        }
        public IDataTableProxy AddTable(string TableName) {
            // If the DataSet already holds a table with this name, Tables.Add throws
            // DuplicateNameException and no proxy is returned.
            DataTable table = new DataTable(TableName);
            m_DataSet.Tables.Add(table);
            return new DataTableProxy(table);
        }
        public bool CanRemoveTable(object Table)
        {
            // Table must be a DataTable object; the cast throws InvalidCastException for anything
            // else.
            return m_DataSet.Tables.CanRemove((DataTable)Table);
        }
        public bool CanRemoveTableByName(string TableName)
        {
            DataTable table = m_DataSet.Tables[TableName];
            // An unknown name returns false instead of throwing.
            return (table != null && m_DataSet.Tables.CanRemove(table));
        }
        public void RemoveTable(object Table)
        {
            m_DataSet.Tables.Remove((DataTable)Table);
        }
        public void RemoveTableByName(string TableName)
        {
            DataTable table = m_DataSet.Tables[TableName];
            // An unknown name is rejected here with ArgumentException. RemoveTable leaves such
            // checks to the collection.
            if (table == null) throw new ArgumentException("Table \"" + TableName + "\" does not exists.");
            m_DataSet.Tables.Remove(table);
        }
        public string TableNames
        {
            get
            {
                // Names are joined with CR LF between them. For example, tables Orders and Items
                // give Orders, CR LF, Items. A DataSet with no tables gives an empty string.
                string names = "";
                foreach (DataTable table in m_DataSet.Tables)
                {
                    if (names.Length > 0) names += "\r\n";
                    names += table.TableName;
                }
                return names;
            }
        }
        public void AcceptChanges() {
            m_DataSet.AcceptChanges();
        }
        public void RejectChanges() {
            m_DataSet.RejectChanges();
        }
        public bool HasChanges() {
            return m_DataSet.HasChanges();
        }
        /// <summary>
        /// RowStates is a DataRowState flag combination passed as an int. For example, 4 | 16 asks
        /// about rows that are Added or Modified.
        /// </summary>
        public bool HasChangesWithState(int RowStates) {
            return m_DataSet.HasChanges((DataRowState)RowStates);
        }
        /// <summary>
        /// Reset returns the DataSet to its initial state, dropping tables and relations. Clear
        /// keeps the schema and removes only the rows.
        /// </summary>
        public void Reset() {
            m_DataSet.Reset();
        }
        public void Clear() {
            m_DataSet.Clear();
        }
        /// <summary>
        /// Clone copies only the schema, while Copy copies both schema and data. Each result gets
        /// its own proxy, which disposes it in its finalizer.
        /// </summary>
        public IDataSetProxy Clone() {
            return new DataSetProxy(m_DataSet.Clone());
        }
        public IDataSetProxy Copy() {
            return new DataSetProxy(m_DataSet.Copy());
        }
        public IDataSetProxy GetChanges()
        {
            // Returns null when nothing has changed, instead of a proxy over an empty result, so
            // callers must test for null.
            if (!m_DataSet.HasChanges()) return null;
            return new DataSetProxy(m_DataSet.GetChanges());
        }
        /// <summary>
        /// DataSet must be a DataSet object, and MissingSchemaAction is the enum's int value.
        /// </summary>
        public void Merge(object DataSet, bool PreserveChanges, int MissingSchemaAction) {
            m_DataSet.Merge((DataSet)DataSet, PreserveChanges, (MissingSchemaAction)MissingSchemaAction);
        }
        public void MergeTable(object DataSet, string TableName, bool PreserveChanges, int MissingSchemaAction) {
            // TableName is looked up in the source DataSet, not in this one.
            m_DataSet.Merge(((DataSet)DataSet).Tables[TableName], PreserveChanges, (MissingSchemaAction)MissingSchemaAction);
        }
        public void GetXml(out string Xml) {
            Xml = m_DataSet.GetXml();
        }
        public void GetXmlSchema(out string XmlSchema) {
            XmlSchema = m_DataSet.GetXmlSchema();
        }
        public void InferXmlSchema(string FileName, string Namespaces) {
            // Namespaces holds one namespace per line. Because CR and LF are split separately, a
            // CRLF pair yields an empty entry. For example, a, CR LF, b splits into a, an empty
            // string and b.
            m_DataSet.InferXmlSchema(FileName, Namespaces.Split(new char[] { '\r', '\n' }));
        }
        public void ReadXmlFromFile(string FileName, int Mode) {
            // Mode is an XmlReadMode value passed as an int. WriteXmlToFile takes an XmlWriteMode
            // in the same way.
            m_DataSet.ReadXml(FileName, (XmlReadMode)Mode);
        }
        public void ReadXmlSchemaFromFile(string FileName) {
            m_DataSet.ReadXmlSchema(FileName);
        }
        public void WriteXmlToFile(string FileName, int Mode) {
            m_DataSet.WriteXml(FileName, (XmlWriteMode)Mode);
        }
        public void WriteXmlSchemaToFile(string FileName) {
            m_DataSet.WriteXmlSchema(FileName);
        }
        public int RelationCount
        { get { return m_DataSet.Relations.Count; } }
        public bool RelationExists(string RelationName)
        {
            return m_DataSet.Relations[RelationName] != null;
        }
        public IDataRelationProxy get_Relation(int index)
        {
            DataRelation relation = m_DataSet.Relations[index];
            if (relation == null) return null;
            return new DataRelationProxy(relation);
        }
        public IDataRelationProxy get_RelationByName(string Name)
        {
            DataRelation relation = m_DataSet.Relations[Name];
            if (relation == null) return null;
            return new DataRelationProxy(relation);
        }
        public IDataRelationProxy AddRelation(string relationName, string parentTableName, string childTableName, string parentColumnNames, string childColumnNames, bool createConstraints, bool nested)
        {
            DataTable parentTable = m_DataSet.Tables[parentTableName];
            if (parentTable == null) throw new ArgumentException("Can not find table \"" + parentTableName + "\".");
            DataTable childTable = m_DataSet.Tables[childTableName];
            if (childTable == null) throw new ArgumentException("Can not find table \"" + childTableName + "\".");
            DataColumn[] parentColumns = Utils.StringToColumns(parentTable, parentColumnNames);
            DataColumn[] childColumns = Utils.StringToColumns(childTable, childColumnNames);
            // Each column list is parsed against its own table by Utils.StringToColumns. With
            // createConstraints true, the relation also brings a unique constraint on the parent
            // columns and a foreign key on the child columns when it is added.
            DataRelation relation = new DataRelation(relationName, parentColumns, childColumns, createConstraints);
            relation.Nested = nested;
            // Add can throw, for example for a duplicate relation name. The relation is then not
            // part of the DataSet and nothing is returned.
            m_DataSet.Relations.Add(relation);
            return new DataRelationProxy(relation);
        }
        public bool CanRemoveRelation(object relation)
        {
            return m_DataSet.Relations.CanRemove((DataRelation)relation);
        }
        public bool CanRemoveRelationByName(string name)
        {
            DataRelation relation = m_DataSet.Relations[name];
            return m_DataSet.Relations.CanRemove(relation);
        }
        public void RemoveRelation(object relation)
        {
            m_DataSet.Relations.Remove((DataRelation)relation);
        }
        public void RemoveRelationByName(string name)
        {
            DataRelation relation = m_DataSet.Relations[name];
            m_DataSet.Relations.Remove(relation);
        }

        private void DoMergeFailed(object sender, MergeFailedEventArgs e)
        {
            // Forwards the conflict text together with the table name, or with an empty string
            // when the event carries no table.
            if (m_EventHandler != null) m_EventHandler.MergeFailed(e.Conflict, e.Table != null ? e.Table.TableName : "");
        }
        private void DoTablesChanging(object sender, System.ComponentModel.CollectionChangeEventArgs e)
        {
            if (m_EventHandler != null)
            {
                string name = "";
                // An empty name is sent when Element is null or not a table. The action is sent as
                // the CollectionChangeAction int: 1 for Add, 2 for Remove, 3 for Refresh.
                if (e.Element != null && e.Element is DataTable) name = (e.Element as DataTable).TableName;
                m_EventHandler.TablesChanging((int)e.Action, name);
            }
        }
        private void DoTablesChanged(object sender, System.ComponentModel.CollectionChangeEventArgs e)
        {
            if (m_EventHandler != null)
            {
                string name = "";
                if (e.Element != null && e.Element is DataTable) name = (e.Element as DataTable).TableName;
                m_EventHandler.TablesChanged((int)e.Action, name);
            }
        }
        private void DoRelationsChanged(object sender, System.ComponentModel.CollectionChangeEventArgs e)
        {
            if (m_EventHandler != null)
            {
                string name = "";
                // Follows the same pattern as the table handlers, reading RelationName from a
                // DataRelation element.
                if (e.Element != null && e.Element is DataRelation) name = (e.Element as DataRelation).RelationName;
                m_EventHandler.RelationsChanged((int)e.Action, name);
            }
        }

        public void ReadXmlFromStream(byte[] data)
        {
            // Reads from an in-memory stream over the bytes using ReadXml's default mode, unlike
            // ReadXmlFromFile, which takes an explicit mode.
            using (MemoryStream stream = new MemoryStream(data))
            {
                m_DataSet.ReadXml(stream);
            }
        }
        public void ReadXmlSchemaFromStream(byte[] data)
        {
            using (MemoryStream stream = new MemoryStream(data))
            {
                m_DataSet.ReadXmlSchema(stream);
            }
        }
        public byte[] WriteXmlToStream()
        {
            using (MemoryStream stream = new MemoryStream())
            {
                m_DataSet.WriteXml(stream);
                // ToArray copies the written bytes before the using block disposes the stream, so
                // the returned array holds the whole document.
                return stream.ToArray();
            }
        }
        public byte[] WriteXmlSchemaToStream()
        {
            using (MemoryStream stream = new MemoryStream())
            {
                m_DataSet.WriteXmlSchema(stream);
                return stream.ToArray();
            }
        }
    }
}
