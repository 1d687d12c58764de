using System;
using System.IO;
using Garviria.ComWrapper;

namespace Garviria.Examples.ComWrapper
{
	/// <summary>
	/// Does a caller's part for the ComWrapper library: usage "ComWrapperExample [file to attach]"
	/// (by default the example's own program file).
	/// </summary>
	internal static class Program
	{
		private static int Main(string[] args)
		{
			string path = args.Length > 0 ? args[0] : typeof(Program).Assembly.Location;

			OutlookMessage message = new OutlookMessage();
			message.From = "ann@example.com";
			message.Subject = "Minutes of the meeting";
			message.AddTo("bob@example.com");
			message.AddTo("carol@example.com");
			message.AddCc("dave@example.com");
			try
			{
				using (FileStream stream = File.OpenRead(path))
				{
					message.AddAttachment(Path.GetFileName(path), stream);
				}
			}
			catch (IOException e)
			{
				Console.Error.WriteLine(e.Message);
				return 1;
			}

			Console.WriteLine("From: {0}", message.From);
			Console.WriteLine("Subject: {0}", message.Subject);
			return 0;
		}
	}
}
