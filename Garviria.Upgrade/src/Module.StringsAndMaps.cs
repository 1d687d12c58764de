unsafe partial class Module
{
  public static unsafe void fkk(kr* c)
  {
    foe((ol*)c);
  }

  public static unsafe void fkl(nx* c)
  {
    foi((om*)c);
  }

  public static unsafe void fkm(nw* c)
  {
    foo((oo*)c);
  }

  /// <summary>
  /// Starts the string slot with the value from dht.
  /// </summary>
  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe db* dbp(db* c)
  {
    *(int*)c = dht();
    return c;
  }

  public static unsafe ushort** fkp(db* c)
  {
    // dbr runs on the slot before its address is returned, so the caller can write a new string
    // into it.
    dbr(c);
    return (ushort**)c;
  }

  public static unsafe ushort* fkq(an* c)
  {
    int pwz = *(int*)c;
    return (ushort*)pwz;
  }

  public static unsafe int dct(ushort* s1, an* s2)
  {
    int nResult;

    // Valid strings are compared through cws, which is wcscmp on s1 and the text that dcr returns.
    if (s1 != null && !dik(s2))             // Both valid.
    {
      nResult = cws(s1, dcr(s2));
    }
    else if (s1 == null)                    // s1 invalid.
    {
      // A null s1 sorts first.
      nResult = -1;
    }
    else if (dik(s2))                       // s2 invalid.
    {
      nResult = 1;
    }
    else                                  // Both invalid.
    {
      nResult = 0;
    }

    return nResult;
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe oc* fkr(oc* c)
  {
    fpm(c);
    return c;
  }

  public static unsafe void fks(oc* c)
  {
    fpn(c);
  }

  public static unsafe nu* fkt(oc* c, nu* rValue)
  {
    // Appends rValue at the end slot from fpp and returns that slot.
    var pImpl = fpo(c, fpp(c), rValue);
    return pImpl;
  }

  public static unsafe int fku(oc* c)
  {
    // The count sits at offset 8, the same layout as the other vectors here.
    var nSize = *(int*)((int)c + 8);
    return nSize;
  }

  public static unsafe nu* fkv(oc* c, int nIndex)
  {
    var pImpl = *(int*)c + nIndex * 4;
    return (nu*)pImpl;
  }

  public static unsafe void fkx(oe* c)
  {
    fpr((nq*)c);
  }

  public static unsafe nq.Iterator* fky(oe* c, nq.Iterator* e, np* rValue)
  {
    // The result iterator is written into e, and e is returned so the call can be chained.
    fps((nq*)c, e, rValue);
    return e;
  }

  public static unsafe nq.Iterator* fkz(oe* c, nq.Iterator* e, ushort** rKey)
  {
    fpt((nq*)c, e, rKey);
    return e;
  }

  public static unsafe void flb(np* c)
  {
  }

  public static unsafe int* flc(np* c)
  {
    // The int sits 4 bytes into the node.
    var pn = (int*)((int)c + 4);
    return pn;
  }

  public static unsafe void fld(no* c)
  {
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe nq.ConstIterator* fle(nq.ConstIterator* c, nq.ConstIterator* rIter)
  {
    *(int*)c = *(int*)rIter;
    return c;
  }

  public static unsafe np* flf(nq.ConstIterator* c)
  {
    var pra = fpw(c);
    return pra;
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe bool flg(nq.ConstIterator* c, nq.ConstIterator* rIter)
  {
    // Two iterators are equal when their first words hold the same value.
    byte fResult = (byte)(*(int*)c == *(int*)rIter ? 1 : 0);
    return fResult != 0;
  }

  public static unsafe void fli(og* c)
  {
    fpy((nt*)c);
  }

  public static unsafe nt.Iterator* flj(og* c, nt.Iterator* e, ns* rValue)
  {
    fpz((nt*)c, e, rValue);
    return e;
  }

  public static unsafe nt.Iterator* flk(og* c, nt.Iterator* e, ushort** rKey)
  {
    fqa((nt*)c, e, rKey);
    return e;
  }

  public static unsafe void flm(ns* c)
  {
  }
}
