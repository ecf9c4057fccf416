/*
 * Runs a set of jobs on an Alchemi manager as one GApplication with one GJob per Job, and turns
 * Alchemi's callbacks into the base class events. ExecJobs starts RunJobs on a new thread. RunJobs
 * fills in the connection, wires the handlers and embeds the executable. It then builds each
 * GJob's files and command line and starts the application. ga_ThreadFinish unpacks outputs and
 * reports results, while ga_ThreadFailed and ga_ApplicationFinish report failures and the end. The
 * shared doneJobs and failedJobs lists keep any GJob from being reported twice. StopJobs stops and
 * disposes ga and gc and aborts the run thread.
 */
using System;
using System.IO;
using System.Data;
using System.Reflection;
using System.Threading;
using System.Net.Sockets;
//Alchemi namespaces
using Alchemi.Core;

namespace ExcelGrid.GridClient
{
	public class AlchemiClient:CGridClient
	{
		private GApplication ga = new GApplication();
		private GConnection gc = new GConnection();
		private Thread runJobs=null;
		
		//Constructors
		public AlchemiClient():base()
		{
		}
		public AlchemiClient(string ServerName, int portNum, JobCollection jobs):base()
		{
			this.Server = ServerName;
			this.Port = portNum;
			this.Jobs = jobs;
		}
		public override void ExecJobs()
		{
			// The run happens on its own thread, so ExecJobs returns at once. Exceptions raised
			// there never reach the caller of ExecJobs; they are reported through JobError.
			runJobs = new Thread(new ThreadStart(RunJobs));
			runJobs.Start();
			
		}
		[STAThread]
		private void RunJobs()
		{
			try
			{
				//Connection details for Alchemi
				gc.Host=this.Server;
				gc.Port=this.Port;
				gc.Username=this.UserName;
				gc.Password=this.Password;
				ga.Connection=gc;
			
				//EventHandlers
				ga.ThreadFinish+=new GThreadFinish(ga_ThreadFinish);
				ga.ThreadFailed+=new GThreadFailed(ga_ThreadFailed);
				ga.ApplicationFinish+=new GApplicationFinish(ga_ApplicationFinish);

				//Check exec exists
				if (this.InExecutable == "" || !File.Exists(this.InExecutable))
				{
					this.ga=null;
					this.gc=null;
					this.OnJobError(new Exception("Input Executable not found!"));
					return;
				}
				// The executable is embedded under its bare file name, which is why RunCommand
				// below starts with that same name.
				this.ga.Manifest.Add(new EmbeddedFileDependency(Path.GetFileName(this.InExecutable), this.InExecutable));
			
				//Setting parameters for jobs
				String cmdPrefix;
				GJob gj;
				foreach (Job j in this.jobs)
				{
					cmdPrefix = "";
					gj = new GJob();
					foreach (GParameter gp in j.Parameters)
					{
						if (gp.ParameterType == GParamType.File)
						{
							if (gp.ParameterDirection == GParamDirection.Input)
							{
								// An input file that does not exist locally is skipped, not
								// treated as an error.
								if (File.Exists((string) gp.Value))
								{
									gj.InputFiles.Add(new EmbeddedFileDependency(Path.GetFileName((string) gp.Value), (string) gp.Value));
								}
							}
							else
							{
								gj.OutputFiles.Add(new EmbeddedFileDependency((string) gp.Value));
							}
						}
						else if ((gp.ParameterType == GParamType.ValueParameter) && (gp.ParameterDirection == GParamDirection.Input))
						{
							// Only input value parameters reach the command line, in collection
							// order; values 3 and x give "tool.exe  3 x", with two spaces because
							// cmdPrefix starts with one.
							cmdPrefix += " "+ gp.Value;
						}
					}
					gj.RunCommand = Path.GetFileName(this.InExecutable) + " " + cmdPrefix;
					this.ga.Threads.Add(gj);
				}
				this.ga.Start();
			}
			catch(ThreadAbortException)
			{
				//StopJobs ended the run, so do nothing.
			}
			catch(System.Exception e)
			{
				this.OnJobError(e);
			}
		}
		public override void StopJobs()
		{
			try
			{
				if (this.ga!=null)
				{
					if (this.ga.Running)
					{
						this.ga.Stop();
						this.ga.Dispose();
					}
				}
				if (this.gc!=null)
				{
					this.gc.Dispose();
				}
				if (this.runJobs.IsAlive)
				{
					this.runJobs.Abort();
				}
			}
			catch
			{
				//dont care!
			}
			finally
			{
				this.ga=null;
				this.gc=null;
			}
		}
		//EVENT HANDLERS
		private void ga_ThreadFinish(GThread thread)
		{
			GJob finJob = (GJob) thread;
			string pathresult="",result;
			string[] output;
			int i=0;
			try
			{
				// The doneJobs check makes each finished GJob produce a single JobComplete.
				if (finJob != null && !doneJobs.Contains(finJob))
				{
					doneJobs.Add(finJob);
					pathresult = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(Assembly.GetExecutingAssembly().Location)), @"JOBS");
					output = new string[finJob.OutputFiles.Count];
					StreamReader sr;
					foreach (FileDependency ffile in finJob.OutputFiles)
					{
						//make sure our dir exists
						if (!Directory.Exists(pathresult))
						{
							Directory.CreateDirectory(pathresult);
						}
						// The job id goes before the extension so outputs of different jobs don't
						// collide; out.txt from job 4 becomes JOBS\out4.txt.
						result = Path.Combine(pathresult, Path.GetFileNameWithoutExtension(ffile.FileName) + finJob.Id + Path.GetExtension(ffile.FileName)); 
						ffile.UnPack(result);

						// Standard output and error are passed on as file paths, other outputs as
						// their trimmed text; output keeps the order of OutputFiles.
						if (ffile.FileName == "StandardOutput" || ffile.FileName == "StandardError")
						{	
							output[i] = result;
						}
						else
						{
							sr = File.OpenText(result);
							result = Path.GetFullPath(result);
							output[i]=sr.ReadToEnd().Trim();
							sr.Close();
						}
						
						i++;
					}
					// raise the appropriate event
					OnJobComplete(finJob.Id.ToString(), output);
				}
			}
			catch(Exception e)
			{
				// Any error still reports the job as complete, with the exception as the only
				// result element.
				OnJobComplete(finJob.Id.ToString(), new object[]{e});
			}

		}
		
		private void ga_ThreadFailed(GThread thread, Exception e)
		{
			GJob failJob= (GJob) thread;
			if (failJob!=null && !failedJobs.Contains(failJob))
			{
				failedJobs.Add(failJob);
				OnJobFailed(failJob.Id.ToString(), e);
			}
		}
		
		private void ga_ApplicationFinish()
		{
			this.OnAppComplete();
			this.ga.Stop();
		}
		
	}
}
