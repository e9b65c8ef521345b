namespace IxneTro.Data
{
	/// <summary>
	/// Summary description for ConstraintType.
	/// </summary>
	public enum ConstraintType
	{
		/// <summary>
		/// Returned when a constraint is neither kind below.
		/// </summary>
		ctUnknown,
		/// <summary>
		/// Foreign key constraint.
		/// </summary>
		ctForeignKey,
		/// <summary>
		/// Unique constraint.
		/// </summary>
		ctUnique
	}

}
