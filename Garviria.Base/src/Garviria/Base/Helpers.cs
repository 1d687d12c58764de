using System;
using System.Configuration;
using System.Diagnostics;
using System.Threading;

namespace Garviria.Base
{
	/// <summary>
	/// Development-mode switch and reports of the suite's leak checks. Development mode is on when the
	/// application setting "Sdk:DevelopmentMode" is true.
	/// </summary>
	public sealed class SdkDiagnostics
	{
		private SdkDiagnostics()
		{
		}

		public static bool InDevelopmentMode
		{
			get
			{
				string pSetting = ConfigurationSettings.AppSettings["Sdk:DevelopmentMode"];
				return pSetting != null && Boolean.Parse(pSetting);
			}
		}

		public static void Fail(string message)
		{
			Trace.Fail(message);
		}

		public static void Assert(bool condition, string message)
		{
			Trace.Assert(condition, message);
		}
	}

	/// <summary>
	/// A bool read and changed with interlocked operations.
	/// </summary>
	public struct InterlockedBool
	{
		private int m_nValue;

		public bool Value
		{
			get { return Thread.VolatileRead(ref m_nValue) != 0; }
			set { Interlocked.Exchange(ref m_nValue, value ? 1 : 0); }
		}

		/// <summary>
		/// Sets the value when it equals comparand; returns the value it had before.
		/// </summary>
		public bool CompareExchange(bool value, bool comparand)
		{
			return Interlocked.CompareExchange(ref m_nValue, value ? 1 : 0, comparand ? 1 : 0) != 0;
		}
	}

	/// <summary>
	/// An int counted with interlocked operations.
	/// </summary>
	public struct InterlockedInt
	{
		private int m_nValue;

		public int Value
		{
			get { return Thread.VolatileRead(ref m_nValue); }
			set { Interlocked.Exchange(ref m_nValue, value); }
		}

		public int Increment()
		{
			return Interlocked.Increment(ref m_nValue);
		}

		public int Decrement()
		{
			return Interlocked.Decrement(ref m_nValue);
		}
	}

	/// <summary>
	/// What was done for an item type in a folder the first time it was seen.
	/// </summary>
	internal enum ItemTypeCreation
	{
		IndexAdapterCreated
	}

	/// <summary>
	/// Conversions between managed values and the storage engine's own forms.
	/// </summary>
	internal sealed class Utilities
	{
		private Utilities()
		{
		}

		public static _GUID UnmanageGuid(Guid guid)
		{
			_GUID result;
			result.m_guid = guid;
			return result;
		}

		public static Guid ManageGuid(_GUID guid)
		{
			return guid.m_guid;
		}
	}
}

/// <summary>
/// The storage engine's GUID (the framework's own _GUID is not accessible).
/// </summary>
internal struct _GUID
{
	public Guid m_guid;
}
