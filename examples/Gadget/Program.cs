// Does the part of the desktop gadget's script: opens the task store, adds a task due today, lists
// today's tasks, completes the task added, shows the list again and deletes it; with --watch it polls
// the store's change queues, as the gadget does to refresh its list, and prints each change.
using System;
using System.Globalization;
using System.Threading;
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
		if (args.Length > 0 && args[0] == "--watch")
		{
			for (DateTime end = DateTime.Now.AddSeconds(args.Length > 1 ? int.Parse(args[1]) : 60); DateTime.Now < end; Thread.Sleep(250))
			{
				ISyncItem task;
				while ((task = tasks.GetNextCreated()) != null)
					Console.WriteLine("Created: " + task.GetValue());
				while ((task = tasks.GetNextUpdated()) != null)
					Console.WriteLine("Updated: {0} {1}", task.GetValue(), task.GetProp("CompletionStatus"));
				while ((task = tasks.GetNextDeleted()) != null)
					Console.WriteLine("Deleted: " + task.GetValue());
			}
			return;
		}
		// The task given, due today, as the gadget's "new task" box would add it.
		ISyncItem added = new SyncItem();
		added.SetValue(args.Length > 0 ? args[0] : "Call the dentist");
		added.SetProp("PriorityLevel", "High");
		added.SetProp("EndUtcDateTimeNullable", DateTime.Today.ToString(CultureInfo.InvariantCulture));
		tasks.SaveItem(added);
		Console.WriteLine("Today's tasks:");
		Show(tasks);

		// A second apart, as a user's clicks are: the store merges changes to one file that come
		// within a quarter of a second, so a watching gadget would see only the last.
		Thread.Sleep(1000);
		added = tasks.GetItemById(added.Id);
		added.SetProp("CompletionStatus", "Completed");
		added.Complete();
		tasks.SaveItem(added);
		Console.WriteLine("Completed: " + added.GetValue());
		Console.WriteLine("Today's tasks:");
		Show(tasks);
		Thread.Sleep(1000);
		tasks.DeleteItem(added.Id);
		Console.WriteLine("Deleted: " + added.GetValue());
	}
}
