/*
 * Runs jobs through a remote service over line-based TCP exchanges and polls it for progress.
 * ExecJobs starts runGBJobs on a new thread. That thread sends every job's parameters in one line,
 * reads back a monitor port, closes that connection and calls monitorJobs. monitorJobs issues
 * director, persist and start, then polls jobs and servers every pollInterval, updating the shared
 * base-class lists and raising events until OnAppComplete sets appComplete. An IOException on
 * either connection leads to resetConn, which stops the run.
 */
using System;
using System.IO;
using System.Data;
using System.Threading;
using System.Net.Sockets;
using System.Text;


namespace ExcelGrid.GridClient
{
	public class GridBusClient:CGridClient
	{
		private Thread runJobs=null;
		private int monitorport=0;
		/// <summary>
		/// In milliseconds; the first poll happens one full interval after start.
		/// </summary>
		private int pollInterval=15000;//15 seconds
		/// <summary>
		/// Counts poll rounds; AppStatusEvent appends it to every status message.
		/// </summary>
		private int numPoll = 0;

		//Constructors
		public GridBusClient():base()
		{
		}
		public GridBusClient(string ServerName, int portNum, JobCollection jobs):base()
		{
			this.Server = ServerName;
			this.Port = portNum;
			this.Jobs = jobs;
		}

		/// <summary>
		/// Each job becomes its parameter values, each followed by a comma, then a semicolon: jobs
		/// with (1,2) and (3) give "1,2,;3,;". Each value must be a string, since it is cast.
		/// </summary>
		private string getParamString()
		{
			StringBuilder paramStr = new StringBuilder();
			foreach (Job j in Jobs)
			{
				foreach (GParameter gp in j.Parameters)
				{
					paramStr.Append(((string)gp.Value)).Append(",");
				}
				paramStr.Append(";");
			}
			return paramStr.ToString();
		}
		public override void ExecJobs()
		{
			try
			{
				//run gridbus and monitor in async
				runJobs=new Thread(new ThreadStart(runGBJobs));
				runJobs.Start();
				
			}
			catch(Exception e)
			{
				this.AppStatusEvent("Error: " + e.ToString(), AppStatusType.Message);
				// A failure to start the thread is reported as status and also rethrown to the
				// caller.
				throw e;
			}
		}
		/// <summary>
		/// When called from the worker thread through resetConn, the abort lands in this very
		/// method, so ThreadAbortException is caught here.
		/// </summary>
		public override void StopJobs()
		{
			try
			{
				if (this.runJobs.IsAlive)
				{
					this.runJobs.Abort();
				}
				
			}
			catch(ThreadAbortException)
			{

			}
			catch (Exception e)
			{
				this.AppStatusEvent("Error: " + e.ToString(), AppStatusType.Message);
				
			}
			
		}

		private void runGBJobs()
		{
			try 
			{
				this.AppStatusEvent("GBCLient connecting to server...", AppStatusType.Message);
				//connect and send the params
				object[] connection = connect(this.Server, this.Port);
				this.AppStatusEvent("Sending jobs to server...", AppStatusType.Message);
				send(this.getParamString(), (StreamWriter)(connection[2]));
				// The reply line must be the monitor port number; any other text makes int.Parse
				// throw, which the general catch below reports as status.
				this.monitorport = int.Parse(receive((StreamReader)(connection[1])));
				disconnect((TcpClient)(connection[0]));
				this.AppStatusEvent("Waiting for results from monitor...", AppStatusType.Message);
				this.monitorJobs();

			}
			catch(ThreadAbortException)
			{
				//expected, so do nothing.
			}
			catch(IOException)
			{
				resetConn();
			}
			catch(Exception e)
			{
				this.AppStatusEvent("Error: " + e.ToString(), AppStatusType.Message);
				
			}
			
		}
		private void monitorJobs()
		{
			TcpClient tcpConnection=null;
			StreamReader reader = null; 
			StreamWriter output = null;
			string feedback=null;
			string[] names=null;
			try
			{
				
				this.AppStatusEvent("Connecting to monitor server:" + this.Server + " on PORT:" + monitorport + "...", AppStatusType.Message);
				object[] connection = connect(this.Server, this.monitorport);
				tcpConnection = ((TcpClient)connection[0]);
				reader = (StreamReader)connection[1];
				output = (StreamWriter)connection[2];
				// Each command writes one line and reads one reply line, so replies must be read
				// in order even when ignored, as with persist. Anything but "OK" from director
				// ends the run with a JobError and no polling.
				string resp = execRemoteCommand("director", output, reader);
				if (resp.Equals("OK"))
				{
					this.AppStatusEvent("Connected", AppStatusType.Message);
					//keep connection alive
					execRemoteCommand("persist", output, reader);
					resp = execRemoteCommand("start", output, reader);
					if (resp.Equals("OK"))
					{
						this.AppStatusEvent("Execution started...", AppStatusType.Message);
					}
					// Only OnAppComplete ends this loop normally; otherwise it ends by an
					// exception such as an abort from StopJobs.
					while (!this.appComplete)
					{
						//Wait
						Thread.Sleep(this.pollInterval);
						this.numPoll++;
						//get jobs
						feedback = execRemoteCommand("getjobs", output, reader);
						this.AppStatusEvent(feedback, AppStatusType.JobList);
						// The job list is space-separated, and empty words are skipped. Unknown names
						// are added to jobs, which raises the total that the completion check
						// compares against.
						names = feedback.Split(new char[]{' '}, StringSplitOptions.RemoveEmptyEntries);
						foreach (string j in names)
						{
							
							//check if job exists
							Job job = Job.findJobByName(j, this.jobs);
							if (job == null)
							{
								job = new Job(j.Trim());
								this.jobs.Add(job);
							}
							//get job details
							if (!j.Trim().Equals(""))
							{
								feedback = execRemoteCommand("getjobinfo " + j.Trim(), output, reader);
								try
								{
									job.extractInfo(feedback);
								}
								catch (Exception e)
								{
									this.AppStatusEvent("Jobs Extract Info Error : " + e.ToString(), AppStatusType.Message);
								}
								switch(job.Status)
								{
									case Job.JobStatusType.Done:
										// Status is queried again on every poll, so these list
										// checks keep each completion or failure from being
										// reported more than once.
										if (! this.doneJobs.Contains(job))
										{
											this.doneJobs.Add(job);
											//raise JobComplete Event
											JobCompleteEvent(job, reader, output);
										}
										break;
									
									case Job.JobStatusType.Failed:
										if (! this.failedJobs.Contains(job))
										{
											this.failedJobs.Add(job);
											//raise JobFailed Event
											this.JobFailedEvent(job);
										}
										break;
									default:
										// Ready or executing: the user is told.
										this.JobStatusEvent(job);
										break;
								}
							}
						}
						// Completion is checked after each poll of the jobs, so that a run whose
						// last job fails ends too.
						if (this.jobs.Count == (this.doneJobs.Count+this.failedJobs.Count))
						{
							//all done then end execution of app
							this.OnAppComplete();
						}
						//Servers 
						names = null;
						// Servers are parsed the same way and sorted into busy, down and ready
						// lists. Entries are only ever added, so a server that changes state can
						// be in several lists.
						feedback = execRemoteCommand("getservers", output, reader);
						this.AppStatusEvent(feedback, AppStatusType.ServerList);
						names = feedback.Split(new char[]{' '}, StringSplitOptions.RemoveEmptyEntries);
						foreach (string s in names)
						{
							
							//check if server exists
							Server server = ExcelGrid.GridClient.Server.findServer(s, this.servers);
							if (server == null)
							{
								server = new Server(s.Trim());
								this.servers.Add(server);
							}
							if (!s.Trim().Equals(""))
							{
								//get server details
								feedback = execRemoteCommand("getserverinfo " + s.Trim(), output, reader);
								try
								{
									server.extractInfo(feedback);
								}
								catch (Exception e)
								{
									this.AppStatusEvent("Jobs Extract Info Error : " + e.ToString(), AppStatusType.Message);
								}
								
								switch(server.Status)
								{
									case ExcelGrid.GridClient.Server.ServerStatusType.Busy:
										if (!this.busyServers.Contains(server))
										{
											this.busyServers.Add(server);
										}
										break;
									case ExcelGrid.GridClient.Server.ServerStatusType.Down:
										if (!this.downServers.Contains(server))
										{
											this.downServers.Add(server);
										}
										break;
									case ExcelGrid.GridClient.Server.ServerStatusType.Ready:
										if (!this.readyServers.Contains(server))
										{
											this.readyServers.Add(server);
										}
										break;
								}
								names=null;
							}
						
						}
						//Finish of appComplete
					}
					this.AppStatusEvent("Completed", AppStatusType.Message);
				}
				else
				{
					this.JobErrorEvent(new Exception("Could not direct monitor! director command failed..."));
				}
			}
			
			
			catch(IOException)
			{
				resetConn();
			}
			
			catch(Exception e)
			{
				this.AppStatusEvent("Monitor Jobs() Error: " + e.ToString(), AppStatusType.Message);
				
			}
			finally
			{
				// Closes the reader, then the writer, then the socket. This also runs when
				// StopJobs aborts the thread, and close errors are either ignored or reported.
				try
				{
					if (reader!=null)
					{
						reader.Close();
					}
					if (output!=null)
					{
						output.Close();
					}
					reader=null;
					output=null;
					disconnect(tcpConnection);
				}
				catch(IOException)
				{ }
				catch (Exception e)
				{
					this.AppStatusEvent("Error closing connection : " + e.ToString(), AppStatusType.Message);
					
				}
			}
			

			
			
		}
		
		/// <summary>
		/// The output is fetched as one reply line over the same monitor connection, in the middle
		/// of the poll, and passed on as a single-element result.
		/// </summary>
		private void JobCompleteEvent(Job j, StreamReader sr, StreamWriter sw)
		{
			string[] res=null;
			//now do something with job
			res = new string[1];
			res[0] = this.execRemoteCommand("getjoboutput " + j.Name, sw, sr);
			// The reported id is the job's place in Jobs, from 0, as AlchemiClient's thread ids are.
			this.OnJobComplete(((System.Collections.IList)this.jobs).IndexOf(j).ToString(), res);
			
						
		}
		private void JobFailedEvent(Job j)
		{
			try
			{
				// Failed jobs are reported by the same id, and with a null exception.
				this.OnJobFailed(((System.Collections.IList)this.jobs).IndexOf(j).ToString(), null);
				
			}
			catch(Exception e)
			{
				this.AppStatusEvent("Error raising JobFailedEvent: " + e.ToString(), AppStatusType.Message);				
			}
		}

		//Raise these for the user to listen to
		private void AppStatusEvent(string statusMessage, AppStatusType msgType)
		{
			// The poll count is appended, so the first message reads like "Connected - poll #:0".
			this.OnAppStatus(statusMessage + " - poll #:" + this.numPoll.ToString(), msgType);
		}
		private void JobStatusEvent(Job j)
		{
			if (j!=null)
			{
				this.OnJobStatus(j.Status, j.Name);
			}
		}
		private void JobErrorEvent(Exception e)
		{
			this.OnJobError(e);
		}
		
		//These methods send remote commands and extract results
		//from the monitor
		private object[] connect(string server, int port)
		{
			// Returns socket, reader and writer in that order; callers cast elements 0, 1 and 2.
			// Both streams share the socket's network stream.
			TcpClient tc = new TcpClient(server, port);
			StreamReader sr = new StreamReader(tc.GetStream());
			StreamWriter sw = new StreamWriter(tc.GetStream()); 
			return new object[]{tc, sr, sw};
		}
		private void disconnect(TcpClient tc)
		{
			if (tc!=null)
			{
				tc.Close();
			}
		}
		private void send(string message, StreamWriter w)
		{
			if (w!=null)
			{
				// A newline is added so each message is exactly one line for the far end; a null
				// message writes nothing but still flushes.
				if ((message!=null) && (!message.EndsWith("\n")))
				{
					message += "\n";
				}
				w.Write( message );
				w.Flush();
				
			}
		}
		private string receive(StreamReader r)
		{
			string rec=null;
			if (r!=null)
			{
				
				// Returns null at end of stream or when there is no reader.
				rec = r.ReadLine();
			}
			return rec;
		}
		
		private string execRemoteCommand(string command, StreamWriter w, StreamReader r)
		{
			send(command, w);
			return receive(r);
		}

		private void resetConn()
		{
			this.AppStatusEvent("Error: Connection with server reset. Shutting down current grid application...", AppStatusType.Message);
			// This runs on the worker thread, so StopJobs aborts that same thread, and the
			// exception unwinds through monitorJobs' finally.
			this.StopJobs();
		}
	}
	
	
}
