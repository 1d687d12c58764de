using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Runtime.Serialization.Formatters;
using System.Text;
using System.Threading;
using Garviria.SpPalm;

namespace Garviria.PlugIn
{
	/// <summary>
	/// A service one process offers another over IPC: its name, its interface, how its objects
	/// live, and how to start the process that hosts it when it isn't running.
	/// </summary>
	public interface IIpcServiceInfo
	{
		ProcessStartInfo HostProcessStartInfo { get; }

		/// <summary>
		/// How long to wait for a started host to offer the service; 0 means the default.
		/// </summary>
		int StartupTimeoutSeconds { get; }

		string Name { get; }
		WellKnownObjectMode ObjectMode { get; }
		Type Interface { get; }
	}

	/// <summary>
	/// Offers services and connects to them, over System.Runtime.Remoting's IpcChannel. Each
	/// service listens on its own port named after the service and the user, so a second start
	/// of a program finds the first.
	/// </summary>
	public sealed class IpcServiceManager
	{
		/// <summary>
		/// The wait for a started host when its service names none.
		/// </summary>
		public const int DefaultStartupTimeoutSeconds = 30;

		private static Hashtable sm_pServerChannels = new Hashtable();
		private static IChannel sm_pClientChannel;

		private IpcServiceManager()
		{
		}

		/// <summary>
		/// The port (pipe) name of a service for the current user.
		/// </summary>
		public static string PortName(IIpcServiceInfo info)
		{
			StringBuilder pName = new StringBuilder("Garviria.");
			foreach (char c in info.Name + "." + Environment.UserName)
				pName.Append(Char.IsLetterOrDigit(c) || c == '.' ? c : '_');
			return pName.ToString();
		}

		public static string ServiceUrl(IIpcServiceInfo info)
		{
			return String.Format("ipc://{0}/{1}", PortName(info), info.Name);
		}

		/// <summary>
		/// Offers the service with objects of the class, made as the service's ObjectMode says.
		/// </summary>
		public static void RegisterService(IIpcServiceInfo info, Type implementation)
		{
			if (!info.Interface.IsAssignableFrom(implementation))
				throw new ArgumentException(String.Format("{0} does not implement {1}.", implementation, info.Interface));
			OpenServerChannel(info);
			RemotingConfiguration.RegisterWellKnownServiceType(implementation, info.Name, info.ObjectMode);
		}

		/// <summary>
		/// Offers the service with the one object given.
		/// </summary>
		public static void RegisterService(IIpcServiceInfo info, MarshalByRefObject service)
		{
			if (!info.Interface.IsInstanceOfType(service))
				throw new ArgumentException(String.Format("{0} does not implement {1}.", service.GetType(), info.Interface));
			OpenServerChannel(info);
			RemotingServices.Marshal(service, info.Name, info.Interface);
		}

		private static void OpenServerChannel(IIpcServiceInfo info)
		{
			lock (sm_pServerChannels)
			{
				if (sm_pServerChannels.ContainsKey(info.Name))
					throw new RemotingException(String.Format("The service {0} is already offered.", info.Name));

				IDictionary pProperties = new Hashtable();
				pProperties["name"] = "Garviria.Server." + info.Name;
				pProperties["portName"] = PortName(info);
				pProperties["exclusiveAddressUse"] = false;
				IpcChannel pChannel = new IpcChannel(pProperties, ClientProvider(), ServerProvider());
				ChannelServices.RegisterChannel(pChannel, false);
				sm_pServerChannels.Add(info.Name, pChannel);
				RemotingServices.Marshal(new IpcPing(), info.Name + ".ping", typeof(IpcPing));
			}
		}

		/// <summary>
		/// Connects to the service; when it does not answer, starts its host with the arguments
		/// added to the host's own and waits for the service to come up. The connection returned
		/// tells whether that worked.
		/// </summary>
		public static ClientSideServiceConnection ConnectToRemoteService(IIpcServiceInfo info, string arguments)
		{
			OpenClientChannel();
			ClientSideServiceConnection pConnection = new ClientSideServiceConnection(info);
			if (pConnection.Connected)
				return pConnection;

			ProcessStartInfo pStartInfo = info.HostProcessStartInfo;
			if (arguments != null && arguments.Length > 0)
				pStartInfo.Arguments = (pStartInfo.Arguments + " " + arguments).Trim();
			pStartInfo.UseShellExecute = false;

			Process pHost = Process.Start(pStartInfo);
			int nTimeoutSeconds = info.StartupTimeoutSeconds > 0 ? info.StartupTimeoutSeconds : DefaultStartupTimeoutSeconds;
			DateTime end = DateTime.UtcNow.AddSeconds(nTimeoutSeconds);
			while (!pConnection.Connected && DateTime.UtcNow < end)
			{
				if (pHost != null && pHost.HasExited)
				{
					// a host that exits at once may have handed its work to one already running
					if (!pConnection.Connected)
						Trace.WriteLine(String.Format("The host of {0} exited with code {1}.", info.Name, pHost.ExitCode));
					break;
				}
				Thread.Sleep(200);
			}
			return pConnection;
		}

		/// <summary>
		/// Whether the service answers.
		/// </summary>
		public static bool IsServiceRunning(IIpcServiceInfo info)
		{
			OpenClientChannel();
			return Ping(info);
		}

		internal static bool Ping(IIpcServiceInfo info)
		{
			try
			{
				IpcPing pPing = (IpcPing)Activator.GetObject(typeof(IpcPing), String.Format("ipc://{0}/{1}.ping", PortName(info), info.Name));
				return pPing.Ping();
			}
			catch (RemotingException)
			{
				return false;
			}
			catch (IOException)
			{
				return false;
			}
			catch (System.Net.Sockets.SocketException)
			{
				return false;
			}
			catch (TimeoutException)
			{
				return false;
			}
		}

		/// <summary>
		/// The client side also listens (on a port of its own), so objects passed to a service,
		/// such as an IHandheld, can be called back.
		/// </summary>
		private static void OpenClientChannel()
		{
			lock (sm_pServerChannels)
			{
				if (sm_pClientChannel != null)
					return;
				IDictionary pProperties = new Hashtable();
				pProperties["name"] = "Garviria.Client";
				pProperties["portName"] = String.Format("Garviria.Client.{0}", Process.GetCurrentProcess().Id);
				IpcChannel pChannel = new IpcChannel(pProperties, ClientProvider(), ServerProvider());
				ChannelServices.RegisterChannel(pChannel, false);
				sm_pClientChannel = pChannel;
			}
		}

		private static IClientChannelSinkProvider ClientProvider()
		{
			return new BinaryClientFormatterSinkProvider();
		}

		private static IServerChannelSinkProvider ServerProvider()
		{
			BinaryServerFormatterSinkProvider pProvider = new BinaryServerFormatterSinkProvider();
			pProvider.TypeFilterLevel = TypeFilterLevel.Full;
			return pProvider;
		}
	}

	/// <summary>
	/// Answers whether a service's host is there.
	/// </summary>
	internal sealed class IpcPing : MarshalByRefObject
	{
		public bool Ping()
		{
			return true;
		}

		public override object InitializeLifetimeService()
		{
			return null;
		}
	}

	/// <summary>
	/// A client's connection to a service.
	/// </summary>
	public sealed class ClientSideServiceConnection : IDisposable
	{
		private IIpcServiceInfo fInfo;
		private object fServiceInterface;
		private bool fDisposed;

		internal ClientSideServiceConnection(IIpcServiceInfo info)
		{
			fInfo = info;
		}

		/// <summary>
		/// Whether the service answers now.
		/// </summary>
		public bool Connected
		{
			get { return !fDisposed && IpcServiceManager.Ping(fInfo); }
		}

		/// <summary>
		/// The service, as its interface.
		/// </summary>
		public object ServiceInterface
		{
			get
			{
				if (fDisposed)
					throw new ObjectDisposedException("ClientSideServiceConnection");
				if (fServiceInterface == null)
					fServiceInterface = Activator.GetObject(fInfo.Interface, IpcServiceManager.ServiceUrl(fInfo));
				return fServiceInterface;
			}
		}

		public void Dispose()
		{
			fDisposed = true;
			fServiceInterface = null;
		}
	}

	/// <summary>
	/// What the conduit asks of the binder process during a HotSync.
	/// </summary>
	public interface IGoBinder
	{
		/// <summary>
		/// Synchronises the binder's database with the handheld; settings are the user's conduit
		/// settings (keys in Ipc).
		/// </summary>
		void Synchronize(IHandheld handheld, IDictionary settings);

		/// <summary>
		/// The conduit is done with the binder.
		/// </summary>
		void Disconnect();
	}

	/// <summary>
	/// The binder's service for the Palm conduit.
	/// </summary>
	public sealed class PalmIpc : IIpcServiceInfo
	{
		private static PalmIpc sm_pInstance = new PalmIpc();

		private PalmIpc()
		{
		}

		public static PalmIpc Value { get { return sm_pInstance; } }

		/// <summary>
		/// Binder.exe beside this assembly, without its window.
		/// </summary>
		public ProcessStartInfo HostProcessStartInfo
		{
			get
			{
				string pFolder = Path.GetDirectoryName(new Uri(typeof(PalmIpc).Assembly.CodeBase).LocalPath);
				return new ProcessStartInfo(Path.Combine(pFolder, "Binder.exe"), "/noui");
			}
		}

		public int StartupTimeoutSeconds { get { return 60; } }
		public string Name { get { return "GoBinderPalm"; } }
		public WellKnownObjectMode ObjectMode { get { return WellKnownObjectMode.Singleton; } }
		public Type Interface { get { return typeof(IGoBinder); } }
	}

	/// <summary>
	/// The keys of the settings the conduit hands the binder with a HotSync.
	/// </summary>
	public sealed class Ipc
	{
		private Ipc()
		{
		}

		public const string UserNameSetting = "UserName";
		public const string UserIdSetting = "UserId";
		public const string ConduitCreatorIdSetting = "ConduitCreatorId";
		public const string PermanentSyncSetting = "PermanentSync";
		public const string TemporarySyncSetting = "TemporarySync";
		public const string UserPasswordSetting = "UserPassword";
		public const string LastSyncCompletionTimeSetting = "LastSyncCompletionTime";
		public const string LastSyncCompletionPcIdSetting = "LastSyncCompletionPcId";
		public const string ViewerIdSetting = "ViewerId";
	}
}
