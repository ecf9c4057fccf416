// Stand-in for a GridBus broker, a server that hands jobs to grid nodes; none is commanded here.
// Started as "GridBusBroker PORT COMMAND [ARGS...]", it listens on PORT on this machine and speaks
// what GridBusClient speaks. A submission is one line of job values (each value followed by ",",
// each job by ";"); the answer is the port of a monitor that runs those jobs on this machine, one
// after another, as COMMAND ARGS with the job's values added, on one node named n1.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;

class Broker
{
	class BrokerJob
	{
		public string Name, Status = "ready", Output = "";
		public string[] Values;
	}

	static string command, arguments;

	static void Main(string[] args)
	{
		command = args[1];
		arguments = string.Join(" ", args.Skip(2));
		TcpListener listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
		listener.Start();
		Console.WriteLine("Broker listening on port " + args[0]);
		while (true)
		{
			using (TcpClient client = listener.AcceptTcpClient())
			{
				StreamReader reader = new StreamReader(client.GetStream());
				StreamWriter writer = new StreamWriter(client.GetStream());
				// The jobs are named as the client names its own: j1, j2...
				List<BrokerJob> jobs = reader.ReadLine().Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)
					.Select((group, i) => new BrokerJob { Name = "j" + (i + 1), Values = group.Substring(0, group.Length - 1).Split(',') })
					.ToList();
				TcpListener monitor = new TcpListener(IPAddress.Loopback, 0);
				monitor.Start();
				new Thread(() => Monitor(monitor, jobs)) { IsBackground = true }.Start();
				writer.WriteLine(((IPEndPoint)monitor.LocalEndpoint).Port);
				writer.Flush();
			}
		}
	}

	static void Monitor(TcpListener monitor, List<BrokerJob> jobs)
	{
		using (TcpClient client = monitor.AcceptTcpClient())
		{
			monitor.Stop();
			StreamReader reader = new StreamReader(client.GetStream());
			StreamWriter writer = new StreamWriter(client.GetStream());
			string line;
			while ((line = reader.ReadLine()) != null)
			{
				string[] words = line.Trim().Split(' ');
				BrokerJob job = jobs.FirstOrDefault(j => words.Length > 1 && j.Name == words[1]);
				string reply;
				lock (jobs)
				{
					switch (words[0])
					{
						case "start":
							new Thread(() => Run(jobs)) { IsBackground = true }.Start();
							reply = "OK";
							break;
						case "getjobs":
							reply = string.Join(" ", jobs.Select(j => j.Name));
							break;
						case "getjobinfo":
							reply = job == null ? "" : "job " + job.Name + " status " + job.Status + " server n1";
							break;
						case "getjoboutput":
							reply = job == null ? "" : job.Output;
							break;
						case "getservers":
							reply = "n1";
							break;
						case "getserverinfo":
							reply = "node n1 status " + (jobs.Any(j => j.Status == "exec") ? "busy" : "ready") + " host " + Dns.GetHostName();
							break;
						default: // director, persist
							reply = "OK";
							break;
					}
				}
				writer.WriteLine(reply);
				writer.Flush();
			}
		}
	}

	static void Run(List<BrokerJob> jobs)
	{
		foreach (BrokerJob job in jobs)
		{
			lock (jobs) job.Status = "exec";
			string status = "failed", output = "";
			try
			{
				ProcessStartInfo psi = new ProcessStartInfo(command, (arguments + " " + string.Join(" ", job.Values)).Trim());
				psi.UseShellExecute = false;
				psi.RedirectStandardOutput = true;
				using (Process p = Process.Start(psi))
				{
					string text = p.StandardOutput.ReadToEnd();
					p.WaitForExit();
					if (p.ExitCode == 0)
					{
						status = "done";
						output = text.Split('\n')[0].Trim();
					}
				}
			}
			catch (Exception e)
			{
				Console.WriteLine(job.Name + ": " + e.Message);
			}
			lock (jobs)
			{
				job.Output = output;
				job.Status = status;
			}
		}
	}
}
