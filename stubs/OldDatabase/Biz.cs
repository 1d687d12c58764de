// Stand-in for the older product's business layer (Biz): the COM manager that opened a database
// and handed out its objects, plus the ink note (IInkNote2), ink plus (IInkPlus) and time (CWxTime)
// values its objects carried. Interface pointers are kept as in COM: an IManager* (IInkNote2*,
// IInkPlus*) points at a cell holding the object, and is freed with Release. The objects come
// from the file that Odb.ObjectFile reads.
using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.Runtime.InteropServices;

namespace Biz
{
	/// <summary>Unmanaged cells that hold a managed object, standing for COM interface pointers.</summary>
	internal static class ObjectCell
	{
		public static IntPtr Alloc(object target)
		{
			IntPtr cell = Marshal.AllocHGlobal(IntPtr.Size);
			Marshal.WriteIntPtr(cell, GCHandle.ToIntPtr(GCHandle.Alloc(target)));
			return cell;
		}

		public static object Target(IntPtr handle)
		{
			return GCHandle.FromIntPtr(handle).Target;
		}

		public static void Free(IntPtr cell)
		{
			if (cell != IntPtr.Zero)
			{
				GCHandle.FromIntPtr(Marshal.ReadIntPtr(cell)).Free();
				Marshal.FreeHGlobal(cell);
			}
		}
	}

	/// <summary>The database manager: opens a database file and finds its objects.</summary>
	public unsafe struct IManager
	{
		private IntPtr fObject;

		/// <summary>Opens the database; throws FileNotFoundException or FormatException.</summary>
		public static IManager* Open(string path)
		{
			return (IManager*)ObjectCell.Alloc(new Odb.ObjectFile(path));
		}

		public static void Release(IManager* manager)
		{
			ObjectCell.Free((IntPtr)manager);
		}

		private ArrayList Records
		{
			get { return ((Odb.ObjectFile)ObjectCell.Target(fObject)).Records; }
		}

		/// <summary>Every object of one kind, in the order the database holds them.</summary>
		public BizObject[] GetObjects(string kind)
		{
			ArrayList found = new ArrayList();
			foreach (Odb.ObjectRecord record in Records)
			{
				if (record.Kind == kind)
				{
					found.Add(new BizObject(record));
				}
			}
			return (BizObject[])found.ToArray(typeof(BizObject));
		}

		/// <summary>The object stored under a path (paths compare without case), or null.</summary>
		public BizObject GetObject(string path)
		{
			path = path.Replace('\\', System.IO.Path.DirectorySeparatorChar);
			foreach (Odb.ObjectRecord record in Records)
			{
				if (string.Compare(record.Path, path, true, CultureInfo.InvariantCulture) == 0)
				{
					return new BizObject(record);
				}
			}
			return null;
		}
	}

	/// <summary>One object of the database and its properties.</summary>
	public unsafe class BizObject
	{
		private Odb.ObjectRecord fRecord;

		internal BizObject(Odb.ObjectRecord record)
		{
			fRecord = record;
		}

		public string Kind { get { return fRecord.Kind; } }
		public string Path { get { return fRecord.Path; } }

		public string Name
		{
			get { return System.IO.Path.GetFileName(fRecord.Path); }
		}

		/// <summary>The folder's password hash; 0 when the object is not protected.</summary>
		public uint PasswordHash
		{
			get { return (uint)GetLong("password"); }
		}

		/// <summary>A missing string property reads as an empty string, as a BSTR would.</summary>
		public string GetString(string property)
		{
			string value = fRecord.Get(property);
			return value == null ? string.Empty : value;
		}

		public string[] GetStrings(string property)
		{
			return fRecord.GetAll(property);
		}

		public int GetInt(string property)
		{
			return (int)GetLong(property);
		}

		private long GetLong(string property)
		{
			string value = fRecord.Get(property);
			return value == null ? 0 : long.Parse(value, CultureInfo.InvariantCulture);
		}

		public bool GetBool(string property)
		{
			string value = GetString(property).ToLowerInvariant();
			return value == "1" || value == "true" || value == "yes";
		}

		/// <summary>A time written yyyy-MM-dd [HH:mm]; a missing one is the null time.</summary>
		public CWxTime GetTime(string property)
		{
			CWxTime time = new CWxTime();
			string value = fRecord.Get(property);
			if (value != null)
			{
				time.Value = DateTime.ParseExact(value, new string[] { "yyyy-MM-dd", "yyyy-MM-dd HH:mm" },
					CultureInfo.InvariantCulture, DateTimeStyles.None).ToOADate();
			}
			return time;
		}

		/// <summary>The object's ink note (page and stroke properties), or null when it has none.</summary>
		public IInkNote2* GetInkNote()
		{
			InkNoteData note = new InkNoteData();
			InkNotePage page = null;
			for (int i = 0; i < fRecord.Count; i++)
			{
				string key = fRecord.KeyAt(i);
				if (key == "page" || (page == null && key == "stroke"))
				{
					page = new InkNotePage();
					note.Pages.Add(page);
				}
				if (key == "page")
				{
					page.Text = fRecord.ValueAt(i);
				}
				else if (key == "stroke")
				{
					page.Strokes.Add(InkNotePage.ParseStroke(fRecord.ValueAt(i)));
				}
			}
			return note.Pages.Count == 0 ? null : (IInkNote2*)ObjectCell.Alloc(note);
		}

		/// <summary>An ink plus value (recognised text with its ink), or null when the property is missing.</summary>
		public IInkPlus* GetInkPlus(string property)
		{
			string value = fRecord.Get(property);
			return value == null ? null : (IInkPlus*)ObjectCell.Alloc(value);
		}
	}

	public class InkNoteData
	{
		public ArrayList Pages = new ArrayList();
	}

	public class InkNotePage
	{
		public string Text = string.Empty;
		public ArrayList Strokes = new ArrayList();

		/// <summary>Points written "x,y x,y ..." in ink space (HIMETRIC).</summary>
		internal static Point[] ParseStroke(string value)
		{
			string[] pairs = value.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
			Point[] points = new Point[pairs.Length];
			for (int i = 0; i < pairs.Length; i++)
			{
				string[] xy = pairs[i].Split(',');
				points[i] = new Point(int.Parse(xy[0], CultureInfo.InvariantCulture), int.Parse(xy[1], CultureInfo.InvariantCulture));
			}
			return points;
		}
	}
}

/// <summary>The older product's time: days since 1899-12-30 (an OLE date); 0 is the null time.</summary>
public struct CWxTime
{
	public double Value;

	public bool IsNull
	{
		get { return Value == 0; }
	}
}

/// <summary>An ink note: pages, each with typed text and ink strokes.</summary>
public unsafe struct IInkNote2
{
	private IntPtr fObject;

	private Biz.InkNoteData Note
	{
		get { return (Biz.InkNoteData)Biz.ObjectCell.Target(fObject); }
	}

	public int PageCount
	{
		get { return Note.Pages.Count; }
	}

	public Biz.InkNotePage GetPage(int index)
	{
		return (Biz.InkNotePage)Note.Pages[index];
	}

	public static void Release(IInkNote2* note)
	{
		Biz.ObjectCell.Free((IntPtr)note);
	}
}

/// <summary>An ink plus value: a short recognised text (titles, names, subjects).</summary>
public unsafe struct IInkPlus
{
	private IntPtr fObject;

	public string Text
	{
		get { return (string)Biz.ObjectCell.Target(fObject); }
	}

	public static void Release(IInkPlus* inkPlus)
	{
		Biz.ObjectCell.Free((IntPtr)inkPlus);
	}
}
