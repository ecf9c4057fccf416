// Stand-in for Alchemi.Core, the client API of the Alchemi grid (a manager that commands remote
// executors), which can't be had here. Only the members that AlchemiClient calls are here. No
// manager is contacted: Start runs the threads one after another on this machine, each as a
// process in a folder of its own that holds the manifest's and its input files.
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace Alchemi.Core
{
	public delegate void GThreadFinish(GThread thread);
	public delegate void GThreadFailed(GThread thread, Exception e);
	public delegate void GApplicationFinish();

	/// <summary>Where the manager would be; nothing connects to it.</summary>
	public class GConnection : IDisposable
	{
		public string Host;
		public int Port;
		public string Username;
		public string Password;
		public void Dispose() { }
	}

	public abstract class GThread
	{
		/// <summary>0, 1, 2... in the order the threads were added to the application.</summary>
		public int Id = -1;
	}

	public abstract class FileDependency
	{
		public string FileName;
		/// <summary>Writes the file's contents to path.</summary>
		public abstract void UnPack(string path);
	}

	/// <summary>A file carried with the job: the bytes of an input, or an output filled when its job ends.</summary>
	public class EmbeddedFileDependency : FileDependency
	{
		internal byte[] Contents;
		public EmbeddedFileDependency(string name) { FileName = name; }
		public EmbeddedFileDependency(string name, string path) : this(name) { Contents = File.ReadAllBytes(path); }
		public override void UnPack(string path) { File.WriteAllBytes(path, Contents ?? new byte[0]); }
	}

	public class FileDependencyCollection : CollectionBase
	{
		public void Add(FileDependency f) { List.Add(f); }
	}

	public class GJob : GThread
	{
		public FileDependencyCollection InputFiles = new FileDependencyCollection();
		public FileDependencyCollection OutputFiles = new FileDependencyCollection();
		/// <summary>The program's file name, then its arguments, separated by spaces.</summary>
		public string RunCommand;
	}

	public class ThreadCollection : CollectionBase
	{
		public void Add(GThread t) { t.Id = Count; List.Add(t); }
	}

	public class GApplication : IDisposable
	{
		public GConnection Connection;
		public FileDependencyCollection Manifest = new FileDependencyCollection();
		public ThreadCollection Threads = new ThreadCollection();
		public event GThreadFinish ThreadFinish;
		public event GThreadFailed ThreadFailed;
		public event GApplicationFinish ApplicationFinish;
		private Thread worker;
		private volatile bool stopped;

		public bool Running { get { return worker != null && worker.IsAlive; } }

		public void Start()
		{
			stopped = false;
			worker = new Thread(RunAll);
			worker.IsBackground = true;
			worker.Start();
		}

		/// <summary>Threads not yet started are not run.</summary>
		public void Stop() { stopped = true; }

		public void Dispose() { Stop(); }

		private void RunAll()
		{
			foreach (GThread t in new ArrayList(Threads))
			{
				if (stopped) return;
				try
				{
					Run((GJob)t);
					if (ThreadFinish != null) ThreadFinish(t);
				}
				catch (Exception e)
				{
					if (ThreadFailed != null) ThreadFailed(t, e);
				}
			}
			if (!stopped && ApplicationFinish != null) ApplicationFinish();
		}

		private void Run(GJob job)
		{
			string dir = Path.Combine(Path.GetTempPath(), "alchemi-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			try
			{
				foreach (FileDependency f in Manifest) f.UnPack(Path.Combine(dir, f.FileName));
				foreach (FileDependency f in job.InputFiles) f.UnPack(Path.Combine(dir, f.FileName));
				string command = job.RunCommand.Trim();
				int space = command.IndexOf(' ');
				ProcessStartInfo psi = new ProcessStartInfo(Path.Combine(dir, space < 0 ? command : command.Substring(0, space)),
					space < 0 ? "" : command.Substring(space + 1).Trim());
				psi.WorkingDirectory = dir;
				psi.UseShellExecute = false;
				psi.RedirectStandardOutput = true;
				psi.RedirectStandardError = true;
				using (Process p = Process.Start(psi))
				{
					System.Threading.Tasks.Task<string> stderr = p.StandardError.ReadToEndAsync();
					string stdout = p.StandardOutput.ReadToEnd();
					p.WaitForExit();
					if (p.ExitCode != 0)
						throw new Exception("Thread " + job.Id + ": the program ended with exit code " + p.ExitCode + ". " + stderr.Result);
					foreach (EmbeddedFileDependency f in job.OutputFiles)
					{
						string path = Path.Combine(dir, f.FileName);
						if (f.FileName == "StandardOutput") f.Contents = System.Text.Encoding.UTF8.GetBytes(stdout);
						else if (f.FileName == "StandardError") f.Contents = System.Text.Encoding.UTF8.GetBytes(stderr.Result);
						else if (File.Exists(path)) f.Contents = File.ReadAllBytes(path);
						else throw new FileNotFoundException("Thread " + job.Id + ": the output file " + f.FileName + " was not written.", path);
					}
				}
			}
			finally
			{
				try { Directory.Delete(dir, true); } catch (IOException) { }
			}
		}
	}
}
