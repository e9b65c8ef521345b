/*
 * Adds the foreign-key view of a constraint: its columns, related table and columns, and its
 * accept/reject, delete and update rules. The rules travel as ints and are cast to and from the
 * System.Data enums. A proxy either wraps an existing ForeignKeyConstraint or builds a new one
 * from names, and in both cases tags itself ctForeignKey.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Runtime.InteropServices;

namespace IxneTro.Data
{
    [Guid("1DF00DC5-3AB3-4D28-A2CA-88A47CC2F096")]
    public class ForeignKeyConstraintProxy : ConstraintProxy, IConstraintProxy, IForeignKeyConstraintProxy
    {
        internal ForeignKeyConstraintProxy(ForeignKeyConstraint cons) : base(cons) { m_ConstraintType = IxneTro.Data.ConstraintType.ctForeignKey; }
        public ForeignKeyConstraintProxy(string Name, string parentTableName, string parentColumnNames, string childColumnNames, int acceptRejectRule, int deleteRule, int updateRule)
        {
            m_ConstraintType = IxneTro.Data.ConstraintType.ctForeignKey;
            // Column names are separated by semicolons. For example, Id;Version gives parent
            // columns Id and Version. Parent and child lists pair up by position.
            string[] parentColumns = parentColumnNames.Split(new char[] { ';' });
            string[] childColumns = childColumnNames.Split(new char[] { ';' });
            m_Constraint = new ForeignKeyConstraint(Name, parentTableName, parentColumns, childColumns, (AcceptRejectRule)acceptRejectRule, (Rule)deleteRule, (Rule)updateRule);
        }
        public string Columns
        {
            get
            {
                // Every getter and setter casts m_Constraint to ForeignKeyConstraint. The cast
                // holds because both constructors store that type.
                return Utils.ColumnsToString(((ForeignKeyConstraint)m_Constraint).Columns);
            }
        }
        public string RelatedTable
        {
            get
            {
                return ((ForeignKeyConstraint)m_Constraint).RelatedTable.TableName;
            }
        }
        public string RelatedColumns
        {
            get
            {
                return Utils.ColumnsToString(((ForeignKeyConstraint)m_Constraint).RelatedColumns);
            }
        }
        public int AcceptRejectRule
        {
            get
            {
                return (int)((ForeignKeyConstraint)m_Constraint).AcceptRejectRule;
            }
            set
            {
                ((ForeignKeyConstraint)m_Constraint).AcceptRejectRule = (AcceptRejectRule)value;
            }
        }
        public int DeleteRule
        {
            get
            {
                // Rule values as ints are 0 for None, 1 for Cascade, 2 for SetNull and 3 for
                // SetDefault. UpdateRule uses the same mapping.
                return (int)((ForeignKeyConstraint)m_Constraint).DeleteRule;
            }
            set
            {
                ((ForeignKeyConstraint)m_Constraint).DeleteRule = (Rule)value;
            }
        }
        public int UpdateRule
        {
            get
            {
                return (int)((ForeignKeyConstraint)m_Constraint).UpdateRule;
            }
            set
            {
                ((ForeignKeyConstraint)m_Constraint).UpdateRule = (Rule)value;
            }
        }
    }
}
