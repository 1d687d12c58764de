using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.Remoting;
using System.Threading;
using Garviria.PlugIn;

namespace IpcHost
{
	public interface IEcho
	{
		int ProcessId { get; }
		string Echo(string text);
		/// <summary>Calls the caller's own echo back, across the processes again.</summary>
		string EchoThrough(IEcho caller, string text);
		void Quit();
	}

	/// <summary>
	/// The echo service, hosted by this program (started with the service's name).
	/// </summary>
	public sealed class EchoIpc : IIpcServiceInfo
	{
		private string fName;

		public EchoIpc(string name)
		{
			fName = name;
		}

		public ProcessStartInfo HostProcessStartInfo
		{
			get
			{
				// CodeBase, not Location: a test runner may run a shadow copy
				string pExe = new Uri(typeof(EchoIpc).Assembly.CodeBase).LocalPath;
				return new ProcessStartInfo(pExe, "");
			}
		}

		public int StartupTimeoutSeconds { get { return 20; } }
		public string Name { get { return fName; } }
		public WellKnownObjectMode ObjectMode { get { return WellKnownObjectMode.Singleton; } }
		public Type Interface { get { return typeof(IEcho); } }
	}

	public sealed class EchoService : MarshalByRefObject, IEcho
	{
		public static ManualResetEvent Done = new ManualResetEvent(false);

		public int ProcessId { get { return Process.GetCurrentProcess().Id; } }
		public string Echo(string text) { return text; }
		public string EchoThrough(IEcho caller, string text) { return caller.Echo(text) + " from " + caller.ProcessId; }
		public void Quit() { Done.Set(); }
		public override object InitializeLifetimeService() { return null; }
	}

	public static class Program
	{
		public static int Main(string[] args)
		{
			IpcServiceManager.RegisterService(new EchoIpc(args[0]), new EchoService());
			// a host nobody stops ends by itself
			EchoService.Done.WaitOne(TimeSpan.FromSeconds(60), false);
			Thread.Sleep(200);
			return 0;
		}
	}
}
