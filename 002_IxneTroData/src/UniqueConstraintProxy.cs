/*
 * Adds the unique-key view, meaning its columns and primary-key flag, to a wrapped
 * UniqueConstraint. The constraint is either an existing one or one built from names, and the
 * proxy is tagged ctUnique.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Runtime.InteropServices;

namespace IxneTro.Data
{
    [Guid("E3FE990E-CCBF-4C23-91EA-16D698128080")]
    public class UniqueConstraintProxy : ConstraintProxy, IConstraintProxy, IUniqueConstraintProxy
    {
        internal UniqueConstraintProxy(UniqueConstraint cons) : base(cons) { m_ConstraintType = IxneTro.Data.ConstraintType.ctUnique; }
        public UniqueConstraintProxy(string Name, string columnNames, bool isPrimaryKey)
        {
            m_ConstraintType = IxneTro.Data.ConstraintType.ctUnique;
            // Column names are separated by semicolons, so A;B makes a two-column key. The
            // constraint is only built here and is not added to any table.
            string[] columns = columnNames.Split(new char[] { ';' });
            m_Constraint = new UniqueConstraint(Name, columns, isPrimaryKey);
        }
        public string Columns
        {
            get
            {
                return Utils.ColumnsToString(((UniqueConstraint)m_Constraint).Columns);
            }
        }
        public bool IsPrimaryKey
        {
            get
            {
                return ((UniqueConstraint)m_Constraint).IsPrimaryKey;
            }
        }
    }
}
