/*
 * Typed list of GParameter built on CollectionBase; Remove ignores indexes outside the list, but
 * the indexer throws for them.
 */
namespace ExcelGrid.GridClient
{
	public class GParameterCollection:System.Collections.CollectionBase
	{
		public GParameterCollection()
		{
		}
		
		public void Add(GParameter gp)
		{
			this.List.Add(gp);
		}

		public void Remove(int index) 
		{
			// Ignore indexes outside the collection.
			if (index > Count - 1 || index < 0)
			{
				return;
			}
			else
			{
				List.RemoveAt(index);
			}
		}

		public GParameter this[int index]  
		{
			get  
			{
				return( (GParameter) List[index] );
			}
		}
	}
}
