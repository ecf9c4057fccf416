/*
 * Tests the grid clients against the SumJob program and a scripted broker, and the parsing and
 * lookup helpers of Job, Server and the collections. Both client tests wait on events the client
 * raises from its own threads, so each collects results under locks or through a wait handle
 * before asserting. The GridBus test plays the broker itself on one listener, answering first the
 * submission and then the monitor's queries.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using ExcelGrid.GridClient;
using Xunit;

public class GridClientTests
{
	/// <summary>
	/// Each row becomes job "j1", "j2"... holding one parameter per value, then an output file
	/// parameter "out.txt", which is the file SumJob writes.
	/// </summary>
	static JobCollection SumJobs(params string[][] rows)
	{
		JobCollection jobs = new JobCollection();
		for (int i = 0; i < rows.Length; i++)
		{
			Job job = new Job("j" + (i + 1));
			job.Parameters = new GParameterCollection();
			foreach (string value in rows[i])
			{
				GParameter p = new GParameter();
				p.Value = value;
				job.Parameters.Add(p);
			}
			GParameter output = new GParameter();
			output.ParameterType = GParamType.File;
			output.ParameterDirection = GParamDirection.Output;
			output.Value = "out.txt";
			job.Parameters.Add(output);
			jobs.Add(job);
		}
		return jobs;
	}

	[Fact]
	public void AlchemiClientRunsEachJobAndReportsItsOutputFailureAndTheCounts()
	{
		AlchemiClient client = new AlchemiClient();
		client.InExecutable = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SumJob.exe");
		// SumJob sums each row: 1+2 gives 3, "x" makes it exit with code 1, and 5+6 gives 11.
		client.Jobs = SumJobs(new[] { "1", "2" }, new[] { "3", "x" }, new[] { "5", "6" });
		Dictionary<string, object> results = new Dictionary<string, object>();
		List<string> failed = new List<string>();
		ManualResetEvent finished = new ManualResetEvent(false);
		int[] counts = null;
		client.JobComplete += (id, result) => { lock (results) results[id] = result[0]; };
		client.JobFailed += (id, e) => { lock (failed) failed.Add(id); };
		client.AppComplete += (done, fail) => { counts = new[] { done, fail }; finished.Set(); };
		client.ExecJobs();
		Assert.True(finished.WaitOne(60000));
		// Results are keyed by thread id, which counts from 0 in the order the jobs were added, so
		// the third job is "2".
		Assert.Equal("3", results["0"]);
		Assert.Equal("11", results["2"]);
		Assert.Equal(new[] { "1" }, failed);
		// Two jobs finished and one failed.
		Assert.Equal(new[] { 2, 1 }, counts);
		// A run that can't be set up, here for want of jobs, is reported as an error.
		AlchemiClient noJobs = new AlchemiClient();
		noJobs.InExecutable = client.InExecutable;
		Exception error = null;
		noJobs.JobError += e => { error = e; finished.Set(); };
		// The same wait handle is reused, so it must be cleared before the second run or WaitOne
		// would return at once.
		finished.Reset();
		noJobs.ExecJobs();
		Assert.True(finished.WaitOne(60000));
		Assert.IsType<NullReferenceException>(error);
	}

	[Fact]
	public void GridBusClientEndsTheRunWhenEveryListedJobIsDone()
	{
		TcpListener broker = new TcpListener(IPAddress.Loopback, 0);
		broker.Start();
		int port = ((IPEndPoint)broker.LocalEndpoint).Port;
		GridBusClient client = new GridBusClient("localhost", port, SumJobs(new[] { "1", "2" }));
		int[] counts = null;
		client.AppComplete += (done, fail) => counts = new[] { done, fail };
		client.ExecJobs();
		using (TcpClient jobs = broker.AcceptTcpClient())
		{
			// The submission gives each value and the output file name a trailing comma and ends
			// each job with a semicolon.
			Assert.Equal("1,2,out.txt,;", new StreamReader(jobs.GetStream()).ReadLine());
			StreamWriter w = new StreamWriter(jobs.GetStream());
			// Answering with the listener's own port makes the client's monitor connection arrive
			// at this same listener.
			w.WriteLine(port);
			w.Flush();
		}
		// The monitor's job list ends with a space.
		Dictionary<string, string> replies = new Dictionary<string, string> { { "getjobs", "j1 " }, { "getjobinfo j1", "job j1 status done" }, { "getjoboutput j1", "3" }, { "getservers", "n1" } };
		using (TcpClient monitor = broker.AcceptTcpClient())
		{
			StreamReader r = new StreamReader(monitor.GetStream());
			StreamWriter w = new StreamWriter(monitor.GetStream());
			DateTime end = DateTime.Now.AddSeconds(40);
			string line;
			// The loop ends when the client closes the monitor connection or after 40 seconds; any
			// query not in the table is answered "OK".
			while (DateTime.Now < end && (line = r.ReadLine()) != null)
			{
				string reply;
				w.WriteLine(replies.TryGetValue(line, out reply) ? reply : "OK");
				w.Flush();
			}
		}
		Assert.Equal(new[] { 1, 0 }, counts);
	}

	[Fact]
	public void JobExtractInfoReadsTheMonitorsPairs()
	{
		Job job = new Job("x");
		job.extractInfo("job j3 status exec server n1");
		Assert.Equal("j3", job.Name);
		Assert.Equal(Job.JobStatusType.Executing, job.Status);
		Assert.Equal("n1", job.ServerNode);
		// The status word matches regardless of case, and a key with no value after it sets an
		// empty string.
		job.extractInfo("status DONE server");
		Assert.Equal(Job.JobStatusType.Done, job.Status);
		Assert.Equal("", job.ServerNode);
		job.extractInfo("status lost");
		Assert.Equal(Job.JobStatusType.Unknown, job.Status);
	}

	[Fact]
	public void ServerExtractInfoKeepsTheStatusOnAnUnknownWord()
	{
		Server server = new Server("x");
		server.extractInfo("node n1 status busy host h1 user me os linux");
		Assert.Equal("linux", server.OS);
		Assert.Equal("n1", server.Name);
		Assert.Equal(Server.ServerStatusType.Busy, server.Status);
		Assert.Equal("h1", server.HostName);
		// Unlike a job, whose unknown status becomes Unknown, the server keeps Busy.
		server.extractInfo("status resting");
		Assert.Equal(Server.ServerStatusType.Busy, server.Status);
	}

	[Fact]
	public void JobsAndServersAreFoundByTheirTrimmedNameOrId()
	{
		JobCollection jobs = SumJobs(new string[0], new string[0]);
		jobs[1].ID = "7";
		Assert.Same(jobs[1], Job.findJobByName(" j2 ", jobs));
		// Lookups trim the name but compare it case-sensitively.
		Assert.Null(Job.findJobByName("J2", jobs));
		Assert.Same(jobs[1], Job.findJobByID("7 ", jobs));
		Assert.Null(Job.findJobByID("8", jobs));
		System.Collections.ArrayList servers = new System.Collections.ArrayList { new Server("n1") };
		Assert.Same(servers[0], Server.findServer("n1 ", servers));
		Assert.Null(Server.findServer("n2", servers));
	}

	[Fact]
	public void CollectionsRemoveOnlyAnIndexInside()
	{
		JobCollection jobs = SumJobs(new[] { "1" }, new[] { "2" });
		jobs.Remove(2);
		jobs.Remove(-1);
		Assert.Equal(2, jobs.Count);
		jobs.Remove(0);
		Assert.Equal("j2", jobs[0].Name);
		GParameterCollection parameters = jobs[0].Parameters;
		// Index 5 is outside the two parameters and is ignored; removing index 0 leaves only the
		// output parameter.
		parameters.Remove(5);
		parameters.Remove(0);
		Assert.Equal(GParamDirection.Output, parameters[0].ParameterDirection);
		Assert.Single(parameters);
	}
}
