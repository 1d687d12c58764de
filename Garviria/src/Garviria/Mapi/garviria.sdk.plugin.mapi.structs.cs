/*
 * Wraps one _SRestriction value in a class, so it can be passed and shared by reference.
 */
using System.Resources;
using System.Security;
using System.Security.Policy;

using Garviria.Base;
using Garviria.Data;
using Garviria.Mapi;
using Garviria.PlugIn;
using Garviria.Std;

namespace Garviria.Mapi
{
	internal class MapiSqlRestriction
	{
		public _SRestriction r;
	}
}
