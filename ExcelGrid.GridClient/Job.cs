using System;

namespace ExcelGrid.GridClient
{
	/// <summary>
	/// Class which represents a unit of execution
	/// </summary>
	public class Job
	{
		/// <summary>
		/// Unknown until a status is parsed, and also for any unrecognised status word.
		/// </summary>
		public enum JobStatusType{Unknown, Failed, Executing, Done, Ready};
		public string ID="";
		public string Name="";
		public Job.JobStatusType Status = Job.JobStatusType.Unknown;
		public GParameterCollection Parameters=null;
		public string ServerNode="";

		public Job(string JobName)
		{
			this.Name = JobName;
			this.Status = Job.JobStatusType.Unknown;
			this.Parameters=null;
			this.ServerNode="";
		}
		/// <summary>
		/// The reply is space-separated key/value pairs. For example, "job j3 status done server
		/// n1" sets Name, Status and ServerNode. A trailing key gets an empty value, and values
		/// cannot contain spaces.
		/// </summary>
		public void extractInfo(string reply)
		{
			int i=0;
			try
			{
				/* 
				* Relevant info extracted from a reply of key/value pairs:
				  job, server, user, status, host, time

				Status indicates job status:
				Exec – Executing 
				Ready – Ready state 
				Done – Job is finished.
				Failed – Job has attempted, but failed to start.
				*/
				string[] keys;
				string k,v;
				keys = reply.Split(' ');
				for (i=0;i<keys.Length;i=i+2)
				{
					k = keys[i];
					v = (i+1 < keys.Length) ? keys[i+1] : "";
					switch (k.Trim().ToLower())
					{
						case "job":
							// Name is overwritten with the server's spelling, which later lookups
							// then match.
							this.Name=v;
							break;
						case "status":
							switch(v.Trim().ToLower())
							{
								case "done":
									this.Status = Job.JobStatusType.Done;
									break;
								case "exec":
									this.Status = Job.JobStatusType.Executing;
									break;
								case "ready":
									this.Status=Job.JobStatusType.Ready;
									break;
								case "failed":
									this.Status=Job.JobStatusType.Failed;
									break;
								default:
									this.Status=Job.JobStatusType.Unknown;
									break;
							}
							break;
						case "host":
							//machine where the job runs
							break;
						case "server":
							//node name
							this.ServerNode=v;
							break;
						case "time":
							break;
						default:
							break;
					}
				}
			}
			catch(Exception e)
			{
				throw e;
			}
		}

		public static Job findJobByName(string name, JobCollection jobs)
		{
			foreach (Job j in jobs)
			{
				// Only the search name is trimmed, and the match is case-sensitive. Returns the
				// first match, or null.
				if (name.Trim().Equals(j.Name))
				{
					return j;
				}
			}
			return null;
		}
		public static Job findJobByID(string id, JobCollection jobs)
		{
			foreach (Job j in jobs)
			{
				// Returns the first job whose ID equals the trimmed id, or null.
				if (id.Trim().Equals(j.ID))
				{
					return j;
				}
			}
			return null;
		}
		
	}
}
