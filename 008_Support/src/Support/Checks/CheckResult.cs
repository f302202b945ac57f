namespace Support.Checks
{
	/// <summary>
	/// What a check found: no issue, an issue, or an error that kept the check from finishing.
	/// </summary>
	public enum CheckResult
	{
		NoIssue,
		HasIssue,
		Error
	}
}
