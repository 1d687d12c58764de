using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Garviria.Binder.UI;
using Garviria.Data;
using Garviria.PlugIn;
using Garviria.Sync;
using IpcHost;
using Xunit;

namespace Sdk.Tests
{
	[PlugIn("Second UI", PlugInType.UI, Order = 2)]
	public class SecondUIPlugIn : IUIPlugIn
	{
		public void Initialize(IBinderApplication binderApplication) { }
	}

	[PlugIn("First UI", PlugInType.UI, Author = "Tests", Order = 1)]
	public class FirstUIPlugIn : IUIPlugIn
	{
		public void Initialize(IBinderApplication binderApplication) { }
	}

	/// <summary>
	/// Marked as a sync provider but is none: passed over.
	/// </summary>
	[PlugIn("Not a provider", PlugInType.SyncProvider)]
	public class NotAProvider
	{
	}

	[PlugIn("Test item", PlugInType.Data, DottedType = "Item.PlugInTest")]
	public class PlugInTestItem : Item
	{
		public PlugInTestItem(Row row) : base(row) { }
	}

	public class PlugInTests
	{
		[Fact]
		public void PlugInManager_FindsMarkedClassesInTheFolder()
		{
			PlugInManager manager = new PlugInManager(Path.GetDirectoryName(typeof(PlugInTests).Assembly.Location));

			Assert.Equal(new object[] { typeof(FirstUIPlugIn), typeof(SecondUIPlugIn) },
				manager.UIPlugIns.ToArray().Select(p => (object)((PlugInInfo)p).PlugInClass));
			Assert.IsType<FirstUIPlugIn>(((PlugInInfo)manager.UIPlugIns[0]).CreateInstance());
			Assert.Empty(manager.SyncProviderPlugIns);

			PlugInInfo data = (PlugInInfo)Assert.Single(manager.DataPlugIns);
			Assert.Equal(new DottedType("Item.PlugInTest"), data.DottedType);

			// rows of the plug-in's type (and below it) load as its class
			Row row = new Row();
			row[Item.FieldDottedType] = new DottedType("Item.PlugInTest.Sub");
			Assert.IsType<PlugInTestItem>(Item.Load(row));
			row[Item.FieldDottedType] = new DottedType("Item.Other");
			Assert.IsType<Item>(Item.Load(row));
		}

		[Fact]
		public void IpcServiceManager_StartsTheHostAndCallsIt()
		{
			EchoIpc info = new EchoIpc("SdkTestEcho" + Process.GetCurrentProcess().Id);
			Assert.False(IpcServiceManager.IsServiceRunning(info));

			using (ClientSideServiceConnection connection = IpcServiceManager.ConnectToRemoteService(info, info.Name))
			{
				Assert.True(connection.Connected);
				IEcho echo = (IEcho)connection.ServiceInterface;
				int host = echo.ProcessId;
				Assert.NotEqual(Process.GetCurrentProcess().Id, host);
				Assert.Equal("over there", echo.Echo("over there"));
				// an object handed over is called back in this process
				Assert.Equal("back from " + Process.GetCurrentProcess().Id, echo.EchoThrough(new EchoService(), "back"));

				// a running host is used, not started again
				using (ClientSideServiceConnection second = IpcServiceManager.ConnectToRemoteService(info, info.Name))
					Assert.Equal(host, ((IEcho)second.ServiceInterface).ProcessId);

				echo.Quit();
				Process.GetProcessById(host).WaitForExit(10000);
				Assert.False(connection.Connected);
			}
		}
	}
}
