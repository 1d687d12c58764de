// The helpers that the upgrade's converters call. Sleep, iswalpha and iswupper do what the Win32
// and C runtime functions of those names do, and AddContactLocator takes the managed string that
// the older database hands over.
using System.Security;
using System.Runtime.CompilerServices;
using System.Threading;

internal static partial class Module
{
	[SuppressUnmanagedCodeSecurity]
	public static void Sleep(uint milliseconds) { Thread.Sleep((int)milliseconds); }

	[SuppressUnmanagedCodeSecurity]
	public static int iswalpha(ushort c) { return char.IsLetter((char)c) ? 1 : 0; }

	[SuppressUnmanagedCodeSecurity]
	public static int iswupper(ushort c) { return char.IsUpper((char)c) ? 1 : 0; }

/// <summary>
/// pwz must be non-null and zero-terminated. The string is copied up to the first zero character.
/// </summary>
public static unsafe string ManageString(ushort* pwz) {
return new string((char*)pwz);
}

/// <summary>
/// The older database hands its strings over as managed strings already, so nothing is copied.
/// </summary>
public static string ManageString(string str) {
return str;
}

/// <summary>
/// Contact details with zero length are skipped, so no empty locator is added to the collection.
/// </summary>
public static unsafe void AddContactLocator(Garviria.Data.Items.ContactLocatorCollection locators, string strData, Garviria.Data.Items.ContactLocatorType locatorType) {
if (strData.Length > 0) {
locators.Add(new  Garviria.Data.Items.ContactLocator(locatorType, Garviria.Ink.InkString.FromPlainText(ManageString(strData))));
}
}

	public static unsafe int TaskSetPriority(ushort cLetter, int nNumber, int* plPriority)
	{
		// A zero letter with a zero number means "no priority" and is stored as int.MaxValue,
		// which sorts after every lettered value and is the sentinel the getters below test for.
		if (cLetter == 0 && nNumber == 0)
		{
			*plPriority = int.MaxValue;
			return 1;
		}
		// Only uppercase letters are accepted; a rejected letter or number returns 0 and leaves
		// *plPriority untouched.
		if (iswupper(cLetter) == 0 || iswalpha(cLetter) == 0)
		{
			return 0;
		}
		// The number must fit in 0..99 so it never reaches the letter's part of the 10000
		// multiplier.
		if (nNumber < 0 || nNumber > 99)
		{
			return 0;
		}
		*plPriority = cLetter * 10000 + nNumber;
		return 1;
	}

	public static ushort TaskGetPriorityLetter(int lPriority)
	{
		if (lPriority == int.MaxValue)
		{
			return 0;
		}
		// Returns 0 for the unset sentinel so that, together with a zero number, it round-trips
		// through TaskSetPriority.
		return (ushort)(lPriority / 10000);
	}

	public static int TaskGetPriorityNumber(int lPriority)
	{
		if (lPriority == int.MaxValue)
		{
			return 0;
		}
		return lPriority % 10000;
	}

	public static int AbcFromPriority(int lPriority)
	{
		// The unset priority maps to the middle level, 1.
		if (lPriority == int.MaxValue)
		{
			return 1;
		}
		// Maps 'A' to 0, 'B' to 1 and 'C' to 2; e.g. 670005 / 10000 = 67, minus 65 gives 2.
		// Letters after 'C' clamp to 2 and anything below 'A' clamps to 0.
		int level = lPriority / 10000 - 65;
		if (level < 0)
		{
			return 0;
		}
		if (level > 2)
		{
			return 2;
		}
		return level;
	}

	/// <summary>
	/// Importance runs the other way from the level: importance 2 gives level 0 and importance 0
	/// gives level 2. Out-of-range input is clamped first.
	/// </summary>
	public static int AbcFromImportance(int lImportance)
	{
		if (lImportance < 0)
		{
			return 2;
		}
		if (lImportance > 2)
		{
			return 0;
		}
		return 2 - lImportance;
	}

	public static int PriorityFromImportance(int lImportance)
	{
		if (lImportance < 0)
		{
			return 670000;
		}
		if (lImportance > 2)
		{
			return 650000;
		}
		// Builds a priority with number 0 from the importance: importance 2 gives 65 * 10000 =
		// 650000 ('A'), importance 0 gives 670000 ('C'). The clamped branches above return the
		// same values.
		return (2 - lImportance + 65) * 10000;
	}
}
