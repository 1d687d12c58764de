// Does the part of the desktop gadget's script: opens the task store, lists today's tasks,
// completes the first open one and shows the list again.
using System;
using System.Globalization;
using Garviria.Gadget;

class Program
{
	static void Show(ISyncDatabase tasks)
	{
		for (int i = 0; i < tasks.Count(); i++)
		{
			ISyncItem task = tasks.GetItemByIndex(i);
			Console.WriteLine("  {0} {1} [{2}]", task.GetProp("CompletionStatus") == "Completed" ? "x" : "-", task.GetValue(), task.GetProp("PriorityLevel"));
		}
	}

	static void Main(string[] args)
	{
		ISyncDatabase tasks = new SyncDatabase();
		if (tasks.Count() == 0)
		{
			// An empty store gets a task due today, as the gadget's "new task" box would add.
			ISyncItem task = new SyncItem();
			task.SetValue(args.Length > 0 ? args[0] : "Call the dentist");
			task.SetProp("PriorityLevel", "High");
			task.SetProp("EndUtcDateTimeNullable", DateTime.Today.ToString(CultureInfo.InvariantCulture));
			tasks.SaveItem(task);
		}
		Console.WriteLine("Today's tasks:");
		Show(tasks);

		for (int i = 0; i < tasks.Count(); i++)
		{
			ISyncItem task = tasks.GetItemByIndex(i);
			if (task.GetProp("CompletionStatus") == "Completed")
				continue;
			task.SetProp("CompletionStatus", "Completed");
			task.Complete();
			tasks.SaveItem(task);
			Console.WriteLine("Completed: " + task.GetValue());
			break;
		}
		Console.WriteLine("Today's tasks:");
		Show(tasks);
	}
}
