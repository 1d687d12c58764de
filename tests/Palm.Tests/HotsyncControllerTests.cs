using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Xunit;

/// <summary>
/// HotsyncController.exe run as a process, as its users start it, against a seeded stand-in desktop.
/// Its message boxes need the display (xvfb-run); a box that stays up keeps the process running.
/// </summary>
public class HotsyncControllerTests
{
	static readonly string[] Desktop = {
		"version 3", "running 0", "syncing 0",
		"user 7 Alice_Smith", "user 9 Bob",
		"conduit Garv 1 2 GarviriaConduit.dll Garviria Garviria data.dat GarvDB",
		"system Garv 1 2 GarviriaConduit.dll Garviria Garviria data.dat GarvDB",
		"conduit memo 1 2 memo.dll Memo Memo memo.dat MemoDB",
	};

	static Process Run(PalmState state, params string[] args)
	{
		ProcessStartInfo start = new ProcessStartInfo("mono");
		start.Arguments = "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HotsyncController.exe") + "\" " + string.Join(" ", args);
		start.UseShellExecute = false;
		start.EnvironmentVariables["PALM_DESKTOP_STATE"] = state.StatePath;
		return Process.Start(start);
	}

	static void Finish(Process process)
	{
		Assert.True(process.WaitForExit(20000), "HotsyncController did not exit");
		Assert.Equal(0, process.ExitCode);
	}

	/// <summary>
	/// Waits until the condition holds, or fails after 20 s.
	/// </summary>
	static void Until(Func<bool> condition)
	{
		Stopwatch watch = Stopwatch.StartNew();
		while (!condition()) {
			Assert.True(watch.ElapsedMilliseconds < 20000, "timed out");
			Thread.Sleep(100);
		}
	}

	[Fact]
	public void StartAndStopChangeTheManagersState()
	{
		using (PalmState state = new PalmState(Desktop)) {
			Finish(Run(state, "start"));
			Assert.Equal("1", state.Value("running"));
			Finish(Run(state, "stop"));
			Assert.Equal("0", state.Value("running"));
		}
	}

	[Fact]
	public void StopWaitsWhileASyncRuns()
	{
		using (PalmState state = new PalmState(Desktop.Select(l => l == "running 0" ? "running 1" : l == "syncing 0" ? "syncing 1" : l).ToArray())) {
			using (Process process = Run(state, "stop")) {
				Assert.False(process.WaitForExit(2000));
				Assert.Equal("1", state.Value("running"));

				state.Write(state.Lines.Select(l => l == "syncing 1" ? "syncing 0" : l).ToArray());
				Finish(process);
				Assert.Equal("0", state.Value("running"));
			}
		}
	}

	[Fact]
	public void ACreatorIdUninstallsThatConduitForEveryUserAndSystemWideAndWarns()
	{
		using (PalmState state = new PalmState(Desktop)) {
			using (Process process = Run(state, "Garv")) {
				Until(() => !state.Lines.Any(l => l.Contains(" Garv ") && !l.StartsWith("perm ")));
				Assert.Contains("perm 7 Garv 3", state.Lines);
				Assert.Contains("perm 9 Garv 3", state.Lines);
				Assert.Contains("conduit memo 1 2 memo.dll Memo Memo memo.dat MemoDB", state.Lines);
				// The warning box is up: the process waits for it to be closed.
				Assert.False(process.WaitForExit(1000));
				process.Kill();
			}
		}
	}

	[Fact]
	public void NoArgumentsShowsTheUsageBox()
	{
		using (PalmState state = new PalmState(Desktop)) {
			string[] before = state.Lines;
			using (Process process = Run(state)) {
				Assert.False(process.WaitForExit(3000));
				process.Kill();
			}
			Assert.Equal(before, state.Lines);
		}
	}

	[Fact]
	public void WithNoDesktopUsersItDoesNothing()
	{
		using (PalmState state = new PalmState("version 3", "running 0", "system Garv 1 2 GarviriaConduit.dll Garviria Garviria data.dat GarvDB")) {
			string[] before = state.Lines;
			Finish(Run(state, "start"));
			Finish(Run(state, "Garv"));
			Finish(Run(state));
			Assert.Equal(before, state.Lines);
		}
	}
}
