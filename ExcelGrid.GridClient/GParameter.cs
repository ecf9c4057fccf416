/*
 * Holds one named job argument: its value, whether it is a file or a plain value, and whether it
 * goes in or out. A new parameter defaults to an input value.
 */
namespace ExcelGrid.GridClient
{
	public class GParameter
	{
		private string _pName;
		private object _pValue;
		private GParamType _pType;
		private GParamDirection _pDirection;

		public GParameter()
		{
			this._pType = GParamType.ValueParameter;
			this._pDirection = GParamDirection.Input;
		}
		
		public object Value
		{
			get{return _pValue;}
			set{_pValue = value;}
		}
		
		public GParamType ParameterType
		{
			get{return _pType;}
			set{_pType = value;}
		}

		public GParamDirection ParameterDirection
		{
			get{return _pDirection;}
			set{_pDirection = value;}
		}

		public string ParamName
		{
			get{return _pName;}
			set{_pName=value;}
		}
	}
	
}
