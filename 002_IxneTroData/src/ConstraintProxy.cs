/*
 * Gives callers name, extended-property and owning-table access to a wrapped Constraint. The
 * ConstraintType tag lets a caller tell which typed proxy it holds. Every member reads or writes
 * the wrapped constraint directly, so changes show up at once in the table and DataSet that own
 * it.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Runtime.InteropServices;

namespace IxneTro.Data
{
    /// <summary>
    /// Wraps a System.Data constraint for COM callers. The unique and foreign-key subclasses set
    /// ConstraintType; any other constraint stays ctUnknown.
    /// </summary>
    [Guid("6CEDCD4C-E1CD-42DD-BF5A-B3BDCF6B857D")]
    public class ConstraintProxy : MarshalByRefObject, IConstraintProxy
    {
        internal Constraint m_Constraint = null;
        internal IxneTro.Data.ConstraintType m_ConstraintType = IxneTro.Data.ConstraintType.ctUnknown;
        IDataTableProxy m_TableProxy = null;

        /// <summary>
        /// Used by subclass constructors that create the Constraint themselves and assign
        /// m_Constraint afterwards.
        /// </summary>
        internal ConstraintProxy() { }
        /// <summary>
        /// Initializes a new instance of the ConstraintProxy class
        /// </summary>
        public ConstraintProxy(Constraint cons)
        {
            m_Constraint = cons;
        }
        public object Constraint
        {
            get
            {
                return m_Constraint;
            }
        }
        public IxneTro.Data.ConstraintType ConstraintType
        {
            get
            {
                return m_ConstraintType;
            }
        }
        public string ConstraintName {
            get { return m_Constraint.ConstraintName; }
            set { m_Constraint.ConstraintName = value; }
        }
        public IDataTableProxy Table
        {
            get
            {
                // The table proxy is created on first access and then cached, so repeated calls
                // return the same proxy. It is built from the constraint's Table as it stands at
                // that first call.
                if (m_TableProxy == null) m_TableProxy = new DataTableProxy(m_Constraint.Table);
                return m_TableProxy;
            }
        }
        public object get_ExtendedProperty(object Key)
        {
            return m_Constraint.ExtendedProperties[Key];
        }
        public void set_ExtendedProperty(object Key, object Value)
        {
            m_Constraint.ExtendedProperties[Key] = Value;
        }
    }
}
