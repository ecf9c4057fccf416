namespace ExcelGrid.GridClient
{
	/// <summary>
	/// Container class for Jobs
	/// </summary>
	
	public class JobCollection:System.Collections.CollectionBase
	{
		public JobCollection()
		{
		}
		
		/// <summary>
		/// Duplicates are allowed and count toward TotalJobs and the GridBus completion check.
		/// </summary>
		public void Add(Job j)
		{
			this.List.Add(j);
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

		/// <summary>
		/// Read-only; an index out of range throws ArgumentOutOfRangeException.
		/// </summary>
		public Job this[int index]  
		{
			get  
			{
				return( (Job) List[index] );
			}
		}
	}
}
