using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Garviria.Binder.UI;
using Garviria.PlugIn;
using Garviria.Sync;

namespace Garviria.Data
{
	/// <summary>
	/// A plug-in class found in an assembly, with what its PlugIn attribute says of it.
	/// </summary>
	public sealed class PlugInInfo
	{
		private PlugInAttribute fAttribute;
		private Type fPlugInClass;

		public PlugInInfo(PlugInAttribute attribute, Type plugInClass)
		{
			fAttribute = attribute;
			fPlugInClass = plugInClass;
		}

		public string Name { get { return fAttribute.Name; } }
		public PlugInType Type { get { return fAttribute.Type; } }
		internal int Order { get { return fAttribute.Order; } }
		public Type PlugInClass { get { return fPlugInClass; } }

		/// <summary>
		/// The item type of a data plug-in; null for other kinds.
		/// </summary>
		public DottedType DottedType
		{
			get { return fAttribute.DottedType == null ? null : new DottedType(fAttribute.DottedType); }
		}

		public object CreateInstance()
		{
			return Activator.CreateInstance(fPlugInClass);
		}

		public override string ToString()
		{
			return Name;
		}
	}

	/// <summary>
	/// The plug-ins of the assemblies (.dll and .exe) in a folder: classes marked with the
	/// PlugIn attribute, by kind, lowest Order first. A UI plug-in must implement IUIPlugIn, a
	/// sync provider ISyncProvider, a data plug-in derive from Item (its class is then what
	/// Item.Load makes for rows of its dotted type); others are passed over.
	/// </summary>
	public sealed class PlugInManager
	{
		private static PlugInManager sm_pManager;
		private static object sm_pLock = new object();

		private string fFolder;
		private ArrayList fDataPlugIns = new ArrayList();
		private ArrayList fUIPlugIns = new ArrayList();
		private ArrayList fSyncProviderPlugIns = new ArrayList();

		/// <summary>
		/// The manager of the application's folder, made on first use.
		/// </summary>
		public static PlugInManager GetPlugInManager()
		{
			lock (sm_pLock)
			{
				if (sm_pManager == null)
					sm_pManager = new PlugInManager(AppDomain.CurrentDomain.BaseDirectory);
				return sm_pManager;
			}
		}

		public PlugInManager(string folder)
		{
			fFolder = folder;
			Hashtable pSeen = new Hashtable();
			ArrayList pFiles = new ArrayList(Directory.GetFiles(folder, "*.dll"));
			pFiles.AddRange(Directory.GetFiles(folder, "*.exe"));
			pFiles.Sort();
			foreach (string pFile in pFiles)
			{
				Assembly pAssembly = LoadPlugInAssembly(pFile);
				if (pAssembly == null || pSeen.ContainsKey(pAssembly.FullName))
					continue;
				pSeen.Add(pAssembly.FullName, pAssembly);
				foreach (Type pType in GetTypes(pAssembly))
					AddPlugIn(pType);
			}
			IComparer pByOrder = new OrderComparer();
			fDataPlugIns.Sort(pByOrder);
			fUIPlugIns.Sort(pByOrder);
			fSyncProviderPlugIns.Sort(pByOrder);
		}

		public string Folder { get { return fFolder; } }

		/// <summary>
		/// PlugInInfo of each data plug-in.
		/// </summary>
		public ArrayList DataPlugIns { get { return fDataPlugIns; } }

		public ArrayList UIPlugIns { get { return fUIPlugIns; } }

		public ArrayList SyncProviderPlugIns { get { return fSyncProviderPlugIns; } }

		/// <summary>
		/// Only assemblies that reference this SDK can hold plug-ins; others are not loaded.
		/// </summary>
		private static Assembly LoadPlugInAssembly(string pFile)
		{
			string pSdkName = typeof(PlugInAttribute).Assembly.GetName().Name;
			try
			{
				AssemblyName pName = AssemblyName.GetAssemblyName(pFile);
				if (pName.Name == pSdkName)
					return null;
				Assembly pAssembly = Assembly.LoadFrom(pFile);
				foreach (AssemblyName pReference in pAssembly.GetReferencedAssemblies())
					if (pReference.Name == pSdkName)
						return pAssembly;
			}
			catch (BadImageFormatException)
			{
				// not a managed assembly
			}
			catch (FileLoadException pException)
			{
				Trace.WriteLine(String.Format("Plug-in assembly {0} could not be loaded: {1}", pFile, pException.Message));
			}
			return null;
		}

		private static Type[] GetTypes(Assembly pAssembly)
		{
			try
			{
				return pAssembly.GetTypes();
			}
			catch (ReflectionTypeLoadException pException)
			{
				ArrayList pTypes = new ArrayList();
				foreach (Type pType in pException.Types)
					if (pType != null)
						pTypes.Add(pType);
				return (Type[])pTypes.ToArray(typeof(Type));
			}
		}

		private void AddPlugIn(Type pType)
		{
			object[] pAttributes = pType.GetCustomAttributes(typeof(PlugInAttribute), false);
			if (pAttributes.Length == 0 || pType.IsAbstract)
				return;
			PlugInInfo pInfo = new PlugInInfo((PlugInAttribute)pAttributes[0], pType);
			switch (pInfo.Type)
			{
				case PlugInType.UI:
					if (typeof(IUIPlugIn).IsAssignableFrom(pType))
					{
						fUIPlugIns.Add(pInfo);
						return;
					}
					break;
				case PlugInType.SyncProvider:
					if (typeof(ISyncProvider).IsAssignableFrom(pType))
					{
						fSyncProviderPlugIns.Add(pInfo);
						return;
					}
					break;
				case PlugInType.Data:
					if (typeof(Item).IsAssignableFrom(pType) && pInfo.DottedType != null && pType.GetConstructor(new Type[] { typeof(Row) }) != null)
					{
						Item.RegisterItemType(pInfo.DottedType, pType);
						fDataPlugIns.Add(pInfo);
						return;
					}
					break;
			}
			Trace.WriteLine(String.Format("{0} is marked as a {1} plug-in but is not one.", pType, pInfo.Type));
		}

		private sealed class OrderComparer : IComparer
		{
			public int Compare(object x, object y)
			{
				PlugInInfo a = (PlugInInfo)x, b = (PlugInInfo)y;
				return a.Order != b.Order ? a.Order.CompareTo(b.Order) : String.CompareOrdinal(a.Name, b.Name);
			}
		}
	}
}
