using System;
using System.IO;
using System.Linq;
using Xunit;

// The stand-in desktop libraries read one state file, named by PALM_DESKTOP_STATE, which is
// process-wide: the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// A seeded state file of the stand-in Palm desktop (see stubs/ManagedPalmInternal), set as the
/// state of this process for the test's lifetime.
/// </summary>
sealed class PalmState : IDisposable
{
	public readonly string Folder = Path.Combine(Path.GetTempPath(), "palm-tests-" + Guid.NewGuid().ToString("N"));
	public readonly string StatePath;

	public PalmState(params string[] lines)
	{
		Directory.CreateDirectory(Folder);
		StatePath = Path.Combine(Folder, "state");
		Write(lines);
		Environment.SetEnvironmentVariable("PALM_DESKTOP_STATE", StatePath);
	}

	/// <summary>
	/// Replaces the state in one step (a rename), so the library never reads half a file.
	/// </summary>
	public void Write(params string[] lines)
	{
		string temp = StatePath + ".seed";
		File.WriteAllText(temp, string.Join("\n", lines.Select(l => l.Replace(' ', '\t').Replace('_', ' '))) + "\n");
		if (File.Exists(StatePath))
			File.Replace(temp, StatePath, null);
		else
			File.Move(temp, StatePath);
	}

	/// <summary>
	/// The state's lines, fields split by single spaces (a space inside a field reads as '_').
	/// </summary>
	public string[] Lines
	{
		get { return File.ReadAllLines(StatePath).Select(l => string.Join(" ", l.Split('\t').Select(f => f.Replace(' ', '_')))).ToArray(); }
	}

	public string Value(string name)
	{
		return Lines.Single(l => l.StartsWith(name + " ")).Substring(name.Length + 1);
	}

	public void Dispose()
	{
		Environment.SetEnvironmentVariable("PALM_DESKTOP_STATE", null);
		Directory.Delete(Folder, true);
	}
}
