namespace TelneRel.IIS
{
	/// <summary>
	/// IIS5(.NET1.1) only
	/// </summary>
	public enum IISWebDirType
	{
		/// <summary>
		/// Numbering starts at 1, so a default zero value matches no member.
		/// </summary>
		IIsWebVirtualDir = 1, 
		IIsWebDirectory = 2,
		IISWebDirUnknow = 3
	}
}
