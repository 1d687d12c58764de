unsafe partial class Module
{
  //
  // CInitTypeMap
  //

  public static unsafe void fiz(CInitTypeMap* c)
  {
  }

  //
  // CInitFactoidMap
  //

  public static unsafe void fjd(CInitFactoidMap* c)
  {
  }
}
