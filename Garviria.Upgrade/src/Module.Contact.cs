unsafe partial class Module
{
  //
  // CContact
  //

  public static unsafe WXINTERFACEMAPENTRY* fjf(CContact* c)
  {
    var pwxiem = fje();
    return pwxiem;
  }

  public static unsafe bool fjj(CContact* c)
  {
    bool fCheckIfModified = false;
    return fCheckIfModified;
  }

  public static unsafe CWxTime* fjm(CContact* c, CWxTime* e)
  {
    // c - 156 + 8 is c - 148, the Biz.oj object; the other CWxTime, bu, cu and cl getters here
    // take the same step.
    fmy((Biz.oj*)((int)c - 156 + 8), e);
    return e;
  }

  public static unsafe CWxTime* fjn(CContact* c, CWxTime* e)
  {
    fmz((Biz.oj*)((int)c - 156 + 8), e);
    return e;
  }
  
  public static unsafe CWxTime* fjo(CContact* c, CWxTime* e)
  {
    fna((Biz.oj*)((int)c - 156 + 8), e);
    return e;
  }
  
  public static unsafe bu* fjp(CContact* c, bu* e)
  {
    uint dw = 0;
    fnb((Biz.oj*)((int)c - 156 + 8), e);
    dw |= 0x00000001;
    return e;
  }
  
  public static unsafe cu* fjq(CContact* c, cu* e)
  {
    uint dw = 0;
    fnf((Biz.oj*)((int)c - 156 + 8), e);
    dw |= 0x00000001;
    return e;
  }

  public static unsafe cl* fjy(CContact* c, cl* e)
  {
    uint dw = 0;
    fng((Biz.oj*)((int)c - 156 + 8), e);
    dw |= 0x00000001;
    return e;
  }

  public static unsafe uint fkb(CContact* c, uint unItemNumber)
  {
    // Item numbers map to property ids through fixed bases: 10 here, then 45, 104, 105, 107 and
    // 109 in the methods that follow. Item 3 gives 13 here and 48 in fkc.
    var unPropId = unItemNumber + 10;
    return unPropId;
  }

  public static unsafe uint fkc(CContact* c, uint unItemNumber)
  {
    var unPropId = unItemNumber + 45;
    return unPropId;
  }

  public static unsafe uint fkd(CContact* c, uint unItemNumber)
  {
    var unPropId = unItemNumber + 104;
    return unPropId;
  }

  public static unsafe uint fke(CContact* c, uint unItemNumber)
  {
    var unPropId = unItemNumber + 105;
    return unPropId;
  }

  public static unsafe uint fkf(CContact* c, uint unItemNumber)
  {
    var unPropId = unItemNumber + 107;
    return unPropId;
  }

  public static unsafe uint fkg(CContact* c, uint unItemNumber)
  {
    var unPropId = unItemNumber + 109;
    return unPropId;
  }

  public static unsafe uint fkh(CContact* c)
  {
    // A fixed 110, which is one more than fkg's base of 109.
    uint dw = (uint)110;
    return dw;
  }
}
