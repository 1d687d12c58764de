// Stand-in for the Windows shell's SHFileOperation (shell32.dll), as Garviria.Spitfile's DataFile
// calls it: delete (to the desktop's trash when undo is allowed), copy and move of a file or folder,
// with a new name on collision. The work is done on disk with System.IO.
using System;
using System.IO;

namespace Garviria.Spitfile
{
	internal static class Win32
	{
		public struct SHFILEOPSTRUCT
		{
			public IntPtr hwnd;
			public uint wFunc;
			public string pFrom;
			public string pTo;
			public int fFlags;
		}

		private const uint FO_MOVE = 1, FO_COPY = 2, FO_DELETE = 3;
		private const int FOF_RENAMEONCOLLISION = 0x0008, FOF_ALLOWUNDO = 0x0040;

		public static int SHFileOperation(ref SHFILEOPSTRUCT op)
		{
			string from = op.pFrom.TrimEnd('\0');
			try
			{
				if (!File.Exists(from) && !Directory.Exists(from))
					return 2;
				if (op.wFunc == FO_DELETE)
				{
					if ((op.fFlags & FOF_ALLOWUNDO) != 0)
					{
						string trash = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Trash", "files");
						Directory.CreateDirectory(trash);
						Move(from, FreeName(Path.Combine(trash, Path.GetFileName(from))));
					}
					else if (Directory.Exists(from))
						Directory.Delete(from, true);
					else
						File.Delete(from);
					return 0;
				}
				string to = op.pTo.TrimEnd('\0');
				if ((op.fFlags & FOF_RENAMEONCOLLISION) != 0)
					to = FreeName(to);
				if (op.wFunc == FO_COPY)
					Copy(from, to);
				else if (op.wFunc == FO_MOVE)
					Move(from, to);
				else
					return 1;
				return 0;
			}
			catch (IOException)
			{
				return 1;
			}
			catch (UnauthorizedAccessException)
			{
				return 5;
			}
		}

		private static string FreeName(string path)
		{
			string candidate = path;
			for (int n = 2; File.Exists(candidate) || Directory.Exists(candidate); n++)
				candidate = Path.Combine(Path.GetDirectoryName(path), Path.GetFileNameWithoutExtension(path) + " (" + n + ")" + Path.GetExtension(path));
			return candidate;
		}

		private static void Move(string from, string to)
		{
			if (Directory.Exists(from))
				Directory.Move(from, to);
			else
				File.Move(from, to);
		}

		private static void Copy(string from, string to)
		{
			if (File.Exists(from))
			{
				File.Copy(from, to);
				return;
			}
			Directory.CreateDirectory(to);
			foreach (string entry in Directory.GetFileSystemEntries(from))
				Copy(entry, Path.Combine(to, Path.GetFileName(entry)));
		}
	}
}
