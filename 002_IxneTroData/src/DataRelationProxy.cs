/*
 * Presents a DataRelation's name, nesting flag, key columns, key constraints, tables and owning
 * DataSet. Column lists are returned as strings; the other objects are returned as new proxies.
 * Nothing is cached, so each read of a navigation property builds a fresh proxy over the same
 * underlying object.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Runtime.InteropServices;

namespace IxneTro.Data
{
    [Guid("4E3DEE9D-00F2-4632-AEBE-92A1E3C6372A")]
    public class DataRelationProxy : MarshalByRefObject, IDataRelationProxy
    {
        internal DataRelation m_DataRelation = null;

        /// <summary>
        /// Initializes a new instance of the DataRelationProxy class
        /// </summary>
        public DataRelationProxy(DataRelation relation)
        {
            m_DataRelation = relation;
        }
        public object DataRelation { get { return m_DataRelation; } }
        public string RelationName {
            get { return m_DataRelation.RelationName; }
            set { m_DataRelation.RelationName = value; }
        }
        public string ChildColumns {
            get { return Utils.ColumnsToString(m_DataRelation.ChildColumns); }
        }
        public IForeignKeyConstraintProxy ChildKeyConstraint {
            // A relation created without constraints has no child key constraint. In that case
            // null is returned instead of a proxy.
            get { return m_DataRelation.ChildKeyConstraint == null ? null : new ForeignKeyConstraintProxy(m_DataRelation.ChildKeyConstraint); }
        }
        public IDataTableProxy ChildTable {
            get { return new DataTableProxy(m_DataRelation.ChildTable); }
        }
        public string ParentColumns {
            get { return Utils.ColumnsToString(m_DataRelation.ParentColumns); }
        }
        public IUniqueConstraintProxy ParentKeyConstraint {
            // Null is returned when the parent side has no unique constraint.
            get { return m_DataRelation.ParentKeyConstraint == null ? null : new UniqueConstraintProxy(m_DataRelation.ParentKeyConstraint); }
        }
        public IDataTableProxy ParentTable {
            get { return new DataTableProxy(m_DataRelation.ParentTable); }
        }
        public IDataSetProxy DataSet {
            // A new DataSetProxy is made on each call. Its event sink starts unset, independent of
            // any other proxy over the same DataSet.
            get { return new DataSetProxy(m_DataRelation.DataSet); }
        }
        public bool Nested {
            get { return m_DataRelation.Nested; }
            set { m_DataRelation.Nested = value; }
        }
    }
}
