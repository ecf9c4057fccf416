using System;
using System.Collections;
using System.Threading;

namespace ExcelGrid.GridClient
{
	/// <summary>
	/// Base for the grid back ends. Subclasses start and stop a run and report through the
	/// protected On* raisers. The ArrayList fields hold the tallies for the current run.
	/// </summary>
	public abstract class CGridClient
	{
		private string _server;
		private int _port;
		private string _username;
		private string _password;
		private string _inExec="";
		protected bool appComplete=false;
		protected JobCollection jobs;
		protected ArrayList servers = new ArrayList();
		protected ArrayList doneJobs = new ArrayList();
		protected ArrayList failedJobs = new ArrayList();
		protected ArrayList busyServers = new ArrayList();
		protected ArrayList downServers = new ArrayList();
		protected ArrayList readyServers = new ArrayList();
		public event GJobFinishEventHandler JobComplete;
		public event GJobFailedEventHandler JobFailed; 
		public event GAppFinishEventHandler AppComplete;
		public event GAppStatusEventHandler AppStatus;
		public event GJobStatusEventHandler JobStatus;
		public event GJobErrorEventHandler JobError;
		public abstract void ExecJobs();
		public abstract void StopJobs();
		protected CGridClient()
		{	
		}
		/// <summary>
		/// The events are raised on the thread that made the client, through its context: the run's
		/// own threads report, and a form's handlers may only touch its controls on the form's thread.
		/// </summary>
		private SynchronizationContext context = SynchronizationContext.Current;
		private void Raise(ThreadStart raise)
		{
			if (context == null) raise(); else context.Send(delegate { raise(); }, null);
		}
		protected void OnJobComplete(string id, object[] result)
		{
			if (JobComplete!=null)
			{
				Raise(delegate { JobComplete(id,result); });
			}
		}
		protected void OnJobFailed(string id, Exception e)
		{
			if (JobFailed!=null)
			{
				Raise(delegate { JobFailed(id,e); });
			}
		}
		protected void OnAppStatus(string status, AppStatusType msgType)
		{
			if (AppStatus!=null)
			{
				Raise(delegate { AppStatus(status, msgType); });
			}
		}
		protected void OnJobStatus(Job.JobStatusType status, string id)
		{
			if (JobStatus!=null)
			{
				Raise(delegate { JobStatus(status, id); });
			}
		}
		protected void OnJobError(Exception e)
		{
			if (JobError!=null)
			{
				Raise(delegate { JobError(e); });
			}
		}
		protected void OnAppComplete()
		{
			// AppComplete fires at most once per client, even if several paths reach the end of
			// the run. The flag is set whether a handler is attached or not, since GridBusClient's
			// poll loop ends on this flag.
			if (!appComplete)
			{
				// Reports the number of done jobs and the number of failed jobs.
				if (AppComplete!=null) Raise(delegate { AppComplete(doneJobs.Count, failedJobs.Count); });
				appComplete = true;
			}
		}
		//Properties
		public string Server
		{
			get 
			{
				return _server;
			}
			set 
			{
				_server = value;
			}
		}
		public int Port
		{
			get 
			{
				return _port;
			}
			set 
			{
				_port = value;
			}
		}
		public string UserName
		{
			get 
			{
				return _username;
			}
			set 
			{
				_username = value;
			}
		}
		public string Password
		{
			get 
			{
				return _password;
			}
			set 
			{
				_password = value;
			}
		}
		public JobCollection Jobs
		{
			get 
			{
				return jobs;
			}
			set 
			{
				jobs = value;
			}
		}
		public string InExecutable
		{
			get 
			{
				return _inExec;
			}
			set 
			{
				_inExec = value;
			}
		}
		public int CompletedJobs
		{
			get
			{
				return doneJobs.Count;
			}
			
		}
		public int FailedJobs
		{
			get
			{
				return failedJobs.Count;
			}
			
		}
		public int TotalJobs
		{
			get
			{
				// Jobs must be set first; a null collection makes this throw
				// NullReferenceException.
				return jobs.Count;
			}
			
		}
	}
}
