/*
 * Static helpers that turn a numeric relationship code into a contact relative, append labelled
 * text, set a property by name through reflection, and shift right without sign extension.
 */
namespace Upgrade
{
  using System;
  using System.Globalization;
  using System.Reflection;

  using Garviria.Ink;
  using Garviria.Data.Items;
  using static global::Module;

  internal partial class Module
  {
    public static void AddContactRelative(
      ContactRelativeCollection relatives, string strName, int relationship )
    {
      // Code 0 adds nothing; 1 becomes Father, 2 and 3 Mother, and any other code stays Guardian.
      if ( relationship != 0 )
      {
        ContactRelationship type = ContactRelationship.Guardian;
        switch ( relationship )
        {
          case 1:
            type = ContactRelationship.Father;
            break;
          case 2:
          case 3:
            type = ContactRelationship.Mother;
            break;
        }
        relatives.Add( new ContactRelative(
          type,
          InkString.FromPlainText( ManageString( strName ) ) ) );
      }  
    } // AddContactRelative()
    
    public static void AddText(
      TextElement text, string label, string strData, TextAttributes attributes )
    {
      // Empty data adds neither line.
      if( strData.Length > 0 ) // any real data
      {
        text.Insert( text.Length, String.Format( "{0}\n", label ), attributes, 0, 0 );
        text.Insert( text.Length, String.Format( "{0}\n", ManageString( strData ) ), attributes, 1, 0 );
      }
    }

    public static void SetProperty( object target, string propertyName, object value )
    {
      object[] args = new object[] { value };
      // An unknown property name makes InvokeMember throw.
      target.GetType().InvokeMember( propertyName, BindingFlags.SetProperty, null, target, args, CultureInfo.CurrentCulture );
    }

    public static int ShiftRightLogical( int n, int nShift )
    {
      // The uint cast makes the shift fill with zeros, so -8 shifted by 1 gives 2147483644 instead
      // of -4.
      return (int)( (uint)n >> nShift );
    }
  }
}
