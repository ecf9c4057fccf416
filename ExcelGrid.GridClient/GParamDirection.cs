namespace ExcelGrid.GridClient
{
	/// <summary>
	/// Represents input/output parameter
	/// </summary>
	public enum GParamDirection{Input, Output}
}
