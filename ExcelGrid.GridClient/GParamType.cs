namespace ExcelGrid.GridClient
{
	/// <summary>
	/// File or a Value
	/// </summary>
	public enum GParamType{File, ValueParameter}
}
