unsafe partial class Module
{
  //
  // CNodeBase
  //

  public static unsafe void exq(lq.CNode* c)
  {
    // Passes the node to etu reinterpreted as its CNodeBase part, so the base routine does the
    // work.
    etu((lq.CNodeBase*)c);
  }

  //
  // CWxSafeArray
  //

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe CWxSafeArray* eym(CWxSafeArray* c)
  {
    // dbs fills the first word with the handle from dhu; that first word is where eyo later reads
    // the array handle back.
    dbs((dc*)c);
    return c;
  }

  public static unsafe void eyn(CWxSafeArray* c, tagSAFEARRAY* handle)
  {
    // dbu runs on the current contents before the first word is overwritten with the new handle.
    dbu((dc*)c);
    *(int*)c = (int)handle;
  }

  public static unsafe tagSAFEARRAY* eyo(CWxSafeArray* c)
  {
    int handle = *(int*)c;
    return (tagSAFEARRAY*)handle;
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe CWxSafeArrayLock* eyp(CWxSafeArrayLock* c, tagSAFEARRAY* psa)
  {
    *(int*)c = 0;
    // The word is cleared first, so a failed SafeArrayLock leaves the lock empty and eyr then does
    // nothing; psa is stored only on S_OK, which marks that an unlock is owed.
    if (SafeArrayLock(psa) == S_OK)
      *(int*)c = (int)psa;
    return c;
  }

  public static unsafe void eyq(CWxSafeArrayLock* c)
  {
    eyr(c);
  }

  public static unsafe void eyr(CWxSafeArrayLock* c)
  {
    // Unlocks only when an array is held, then clears the word, so calling eyr by hand and then
    // the destructor eyq unlocks just once.
    if (*(int*)c != 0)
    {
      SafeArrayUnlock(*(int*)c);
      *(int*)c = 0;
    }
  }

  public static unsafe void eyt(CWxSafeArray* c)
  {
    dbt((dc*)c);
  }

  public static int dwi(int n, int nShift)
  {
    // Arithmetic right shift: n = 0x1234 with nShift 8 gives 0x12, and a negative n stays
    // negative.
    var nHiByte = (n >> nShift);
    return nHiByte;
  }

  public static unsafe byte* dwj(int* pnValue, byte* pabyBuffer)
  {
    var pabyOutBuffer = fez(pnValue, pabyBuffer);
    return pabyOutBuffer;
  }

  //
  // CCompass
  //

  public static unsafe WXINTERFACEMAPENTRY* eyx(CCompass* c)
  {
    var pwxiem = eyw();
    return pwxiem;
  }

  public static unsafe CWxTime* ezd(CCompass* c, CWxTime* e)
  {
    // c - 152 + 8 is c - 144, the Biz.mm object lying 144 bytes before the CCompass pointer; eze,
    // ezf, ezg, ezh and ezl take the same step, fill e through their helper and return it.
    fat((Biz.mm*)((int)c - 152 + 8), e);
    return e;
  }
  
  public static unsafe CWxTime* eze(CCompass* c, CWxTime* e)
  {
    fau((Biz.mm*)((int)c - 152 + 8), e);
    return e;
  }
  
  public static unsafe CWxTime* ezf(CCompass* c, CWxTime* e)
  {
    fav((Biz.mm*)((int)c - 152 + 8), e);
    return e;
  }
  
  public static unsafe bu* ezg(CCompass* c, bu* e)
  {
    uint dw = 0;
    faw((Biz.mm*)((int)c - 152 + 8), e);
    dw |= 0x00000001;
    return e;
  }
  
  public static unsafe cu* ezh(CCompass* c, cu* e)
  {
    uint dw = 0;
    fba((Biz.mm*)((int)c - 152 + 8), e);
    dw |= 0x00000001;
    return e;
  }

  public static unsafe cl* ezl(CCompass* c, cl* e)
  {
    uint dw = 0;
    fbb((Biz.mm*)((int)c - 152 + 8), e);
    dw |= 0x00000001;
    return e;
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe dc* dbs(dc* c)
  {
    int handle = dhu();
    *(int*)c = handle;
    return c;
  }

  public static unsafe tagSAFEARRAY* ezo(dc* c)
  {
    int handle = *(int*)c;
    return (tagSAFEARRAY*)handle;
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe ml* ezp(ml* c)
  {
    fch(c);
    return c;
  }

  public static unsafe void ezq(ml* c)
  {
    fci(c);
  }

  public static unsafe mi* ezr(ml* c, mi* rValue)
  {
    // Appends: fck gives the end slot, so inserting there puts rValue after the last element and
    // returns the new slot.
    var pImpl = fcj(c, fck(c), rValue);
    return pImpl;
  }

  public static unsafe int ezs(ml* c)
  {
    // The element count lives at offset 8; the data pointer is at offset 0.
    var nSize = *(int*)((int)c + 8);
    return nSize;
  }

  public static unsafe mi* ezt(ml* c, int nIndex)
  {
    // Address of slot nIndex at 4 bytes per slot; the caller must keep nIndex below the count from
    // ezs.
    var pImpl = *(int*)c + nIndex * 4;
    return (mi*)pImpl;
  }

  public static unsafe void ezw(Biz.mm* c)
  {
    // Sets the variant that det returns for index 2 of the field at offset 52 from det's result
    // for index 1; ezx does the same one step higher, from 2 into 3.
    cyi(det((ef*)((int)c + 52), 2), det((ef*)((int)c + 52), 1));
  }
  
  public static unsafe void ezx(Biz.mm* c)
  {
    cyi(det((ef*)((int)c + 52), 3), det((ef*)((int)c + 52), 2));
  }

  public static unsafe void faa(Biz.mm* c)
  {
    // Stores the raw pointer value 1 into the variant for index 6.
    cyi(det((ef*)((int)c + 52), 6), (IUnknown*)1);
  }
  
  public static unsafe void fae(Biz.mm* c)
  {
  }
  
  public static unsafe void faf(Biz.mm* c)
  {
    ezu(c);
  }

  public static unsafe void fap(Biz.mm* c, Odb.IObjProp* pIObjProp)
  {
  }

  public static unsafe void far(Biz.mm* c)
  {
  }

  public static unsafe bool fas(Biz.mm* c)
  {
    bool fDirty = false;
    return fDirty;
  }

  public static unsafe void fbc(Biz.mm* c, Biz.IPersistCoordinator* pIPersistCoordinator, ushort* pwzPath)
  {
    // Records the coordinator at offset 8 and the path at offset 12, then clears the byte flags at
    // offsets 49 and 140.
    djz((eg*)((int)c + 8), pIPersistCoordinator);
    dcm((an*)((int)c + 12), pwzPath);
    *(sbyte*)((int)c + 49) = 0;
    *(sbyte*)((int)c + 140) = 0;
  }

  public static unsafe void fbk(mj* c)
  {
    // fco destroys the elements and frees the buffer, then fcn zeroes all three header words,
    // leaving an empty vector.
    fco(c);
    fcn(c);
  }
  
  public static unsafe mh* fbl(mj* c, mh* rValue)
  {
    // Same append pattern as ezr, for mh slots.
    var pImpl = fcp(c, fcq(c), rValue);
    return pImpl;
  }

  public static unsafe int fbm(mj* c)
  {
    var nSize = *(int*)((int)c + 8);
    return nSize;
  }
  
  public static unsafe mh* fbn(mj* c, int nIndex)
  {
    var pImpl = *(int*)c + nIndex * 4;
    return (mh*)pImpl;
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe mh* fbo(mh* c, COMPASSROLE* handle)
  {
    *(int*)c = (int)handle;
    // After the COMPASSROLE pointer is copied, fcs adds a reference, so each mh holding it counts
    // once; fbp gives that reference back.
    fcs(c);
    return c;
  }
  
  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe mh* fbo(mh* c, mh* r)
  {
    *(int*)c = *(int*)r;
    fcs(c);
    return c;
  }
  
  public static unsafe void fbp(mh* c)
  {
    fcr(c);
  }
  
  public static unsafe COMPASSROLE* fbq(mh* c)
  {
    int handle = *(int*)c;
    return (COMPASSROLE*)handle;
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe mi* fbr(mi* c, COMPASSROCK* handle)
  {
    *(int*)c = (int)handle;
    // Same as fbo: the copied COMPASSROCK pointer gains a reference through fcu, and fbs releases
    // it.
    fcu(c);
    return c;
  }
  
  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe mi* fbr(mi* c, mi* r)
  {
    *(int*)c = *(int*)r;
    fcu(c);
    return c;
  }
  
  public static unsafe void fbs(mi* c)
  {
    fct(c);
  }

  public static unsafe COMPASSROCK* fbt(mi* c)
  {
    int handle = *(int*)c;
    return (COMPASSROCK*)handle;
  }

  public static unsafe void fbu(mk* c)
  {
    dci((an*)c);
  }

  public static unsafe WXINTERFACEMAPENTRY* fca(mp* c)
  {
    var pwxiem = fcx();
    return pwxiem;
  }
  
  public static unsafe int fcc(mp* c, int fLock)
  {
    // Any nonzero fLock calls cvv and zero calls cvw; S_OK is returned either way.
    if (fLock != (int)FALSE)
      cvv();
    else
      cvw();
    return S_OK;
  }

  public static unsafe void fcf(mt* c)
  {
    fda((mu*)c);
  }

  /// <summary>
  /// Empty vector: the data pointer, the word at offset 4 and the count at offset 8 are all zero.
  /// </summary>
  public static unsafe void fch(ml* c)
  {
    *(int*)c = 0;
    *(int*)(((int)c) + 4) = 0;
    *(int*)(((int)c) + 8) = 0;
  }

  public static unsafe void fci(ml* c)
  {
    // Without a buffer nothing happens. Otherwise feb destroys each of the count elements in
    // place, dua frees the buffer and the data pointer is cleared.
    if (*(int*)c != 0)
    {
      feb((mi*)*(int*)c, *(int*)(((int)c) + 8));
      fec((mi*)*(int*)c);
      *(int*)c = 0;
    }
  }

  public static unsafe mi* fcj(ml* c, mi* it, mi* rValue)
  {
    var pImpl = fcj(c, it, rValue, 1);
    return pImpl;
  }

  public static unsafe mi* fck(ml* c)
  {
    // End address is the base plus count times 4: with base 0x1000 and count 3 this is 0x100C.
    var pImpl = *(int*)c + (*(int*)(((int)c) + 8)) * 4;
    return (mi*)pImpl;
  }

  public static unsafe void fcn(mj* c)
  {
    *(int*)c = 0;
    *(int*)(((int)c) + 4) = 0;
    *(int*)(((int)c) + 8) = 0;
  }

  public static unsafe void fco(mj* c)
  {
    if (*(int*)c != 0)
    {
      fed((mh*)*(int*)c, *(int*)(((int)c) + 8));
      fee((mh*)*(int*)c);
      *(int*)c = 0;
    }
  }

  public static unsafe mh* fcp(mj* c, mh* it, mh* rValue)
  {
    var pImpl = fcp(c, it, rValue, 1);
    return pImpl;
  }

  public static unsafe mh* fcq(mj* c)
  {
    var pImpl = *(int*)c + (*((int*)((int)c + 8))) * 4;
    return (mh*)pImpl;
  }

  public static unsafe void fcr(mh* c)
  {
    if (*(int*)c != 0)
    {
      // Drops one reference and deletes the COMPASSROLE through ffh only when the count reaches
      // zero; the slot is cleared in both cases.
      if (ffg((COMPASSROLE*)(*(int*)c)) == 0)
        ffh((COMPASSROLE*)(*(int*)c));
      *(int*)c = 0;
    }
  }

  public static unsafe void fcs(mh* c)
  {
    // Null slots are skipped, so copying an empty mh adds no reference.
    if (*(int*)c != 0)
      ffi((COMPASSROLE*)(*(int*)c));
  }

  public static unsafe void fct(mi* c)
  {
    if (*(int*)c != 0)
    {
      if (ffj((COMPASSROCK*)(*(int*)c)) == 0)
        ffk((COMPASSROCK*)(*(int*)c));
      *(int*)c = 0;
    }
  }

  public static unsafe void fcu(mi* c)
  {
    if (*(int*)c != 0)
      ffl((COMPASSROCK*)(*(int*)c));
  }

  public static unsafe void fcw(mn* c)
  {
    dci((an*)c);
  }

  public static unsafe mq* fcz(mt* c)
  {
    int handle = *(int*)c;
    return (mq*)handle;
  }

  public static unsafe void fda(mu* c)
  {
    fej(c);
  }

  public static unsafe mq.CContainedObject* fdg(mq* c)
  {
    // The contained object starts 8 bytes into mq; fdh, fdi and fdj pass it on, as a
    // CWxComObjectRoot, to cwe, cwf and cwg.
    var pco = (mq.CContainedObject*)((int)c + 8);
    return pco;
  }

  public static unsafe int fdh(mq.CContainedObject* c, _GUID* riid, void** ppvObj)
  {
    var hr = cwe((CWxComObjectRoot*)c, riid, ppvObj);
    return hr;
  }

  public static unsafe uint fdi(mq.CContainedObject* c)
  {
    var dwCurrRef = cwf((CWxComObjectRoot*)c);
    return dwCurrRef;
  }

  public static unsafe uint fdj(mq.CContainedObject* c)
  {
    var dwCurrRef = cwg((CWxComObjectRoot*)c);
    return dwCurrRef;
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe ms* fdl(ms* c, mr* pIFace)
  {
    *(int*)c = (int)pIFace;
    fel(c);
    return c;
  }

  public static unsafe void fdm(ms* c)
  {
    fem(c);
  }

  public static unsafe mr* fdn(ms* c)
  {
    int pIFace = *(int*)c;
    return (mr*)pIFace;
  }

  public static unsafe void feb(mi* p, int n)
  {
    // Destroys n elements in place with flag 0, which releases each reference but leaves the slot
    // memory; an n of 0 or less does nothing.
    while (n-- > 0)
      fen(p++, 0);
  }

  public static unsafe void fec(mi* p)
  {
    dua((byte*)p);
  }

  public static unsafe mi* fcj(ml* c, mi* it, mi* rValue, int nRepeat)
  {
    // The index is saved before growing because feq may move the buffer: it is the byte offset of
    // it from the base, divided by 4. After feq, it is rebuilt from the new base.
    var dwIndex = (int)((((int)it) - *(int*)c) >> 2);
    feq(c, ezs(c) + nRepeat);
    it = (mi*)*(int*)c + dwIndex;
    // Shifts the tail up by nRepeat slots: with 3 elements and an insert at index 1, 8 bytes
    // (slots 1 and 2) move to slots 2 and 3, then fep fills slot 1 from rValue and the count
    // becomes 4.
    memmove(it + nRepeat, it, (uint)((((int)fck(c) - (int)it) >> 2) * 4));
    fep(it, rValue, nRepeat);
    *(int*)(((int)c) + 8) = ezs(c) + nRepeat;
    // Returns the first inserted slot, recomputed from the current base.
    var pImpl = (mi*)*(int*)c + dwIndex;
    return pImpl;
  }

  public static unsafe void fed(mh* p, int n)
  {
    while (n-- > 0)
      feo(p++, 0);
  }

  public static unsafe void fee(mh* p)
  {
    dua((byte*)p);
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe mj* fef(mj* c)
  {
    fcn(c);
    return c;
  }

  public static unsafe void feg(mj* c)
  {
    fco(c);
  }

  public static unsafe mh* fcp(mj* c, mh* it, mh* rValue, int nRepeat)
  {
    // Same steps as the mi insert above, growing with fes and filling with fer.
    var dwIndex = (int)((((int)it) - *(int*)c) >> 2);
    fes(c, fbm(c) + nRepeat);
    it = (mh*)*(int*)c + dwIndex;
    memmove(it + nRepeat, it, (uint)((((int)fcq(c) - (int)it) >> 2) * 4));
    fer(it, rValue, nRepeat);
    *(int*)(((int)c) + 8) = fbm(c) + nRepeat;
    var pImpl = (mh*)*(int*)c + dwIndex;
    return pImpl;
  }

  public static unsafe void feh(mt* c)
  {
    fet(*(int*)c);
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe mu* fei(mu* c, mq** handle)
  {
    *(int*)c = *(int*)handle;
    return c;
  }

  public static unsafe void fej(mu* c)
  {
    // fev is null, so only a held pointer goes to feu; the slot is then reset to null so a second
    // call does nothing.
    if (*(int*)c != (int)fev())
    {
      feu(*(int*)c);
      *(int*)c = (int)fev();
    }
  }

  public static unsafe void fel(ms* c)
  {
    few(*(int*)c);
  }

  public static unsafe void* fen(mi* c, uint e)
  {
    fbs(c);
    // Bit 0 of e decides whether the slot memory itself is deleted; feb passes 0, so only the
    // reference is dropped.
    if ((e & 1) != 0)
      delete(c);
    return c;
  }

  public static unsafe void* feo(mh* c, uint e)
  {
    fbp(c);
    if ((e & 1) != 0)
      delete(c);
    return c;
  }

  public static unsafe mq* fev()
  {
    return null;
  }

  public static unsafe mi* fex(int nLen)
  {
    // One 4-byte slot per element: nLen 5 requests 20 bytes.
    void* pv = juw((uint)(nLen * 4), 0);
    return (mi*)pv;
  }

  public static unsafe mh* fey(int nLen)
  {
    void* pv = juw((uint)(nLen * 4), 0);
    return (mh*)pv;
  }

  public static unsafe mk* ffc(mk* c, an* x, int* y)
  {
    uint _exception_code = 0;
    ffq(c, x, y);
    _exception_code |= 1;
    return c;
  }

  public static unsafe mn* ffe(mn* c, an* x, int* y)
  {
    uint _exception_code = 0;
    fft(c, x, y);
    _exception_code |= 1;
    return c;
  }

  public static unsafe uint ffg(COMPASSROLE* p)
  {
    // The reference count is found by stepping 8 bytes back from p and rounding down to a multiple
    // of 8: p = 0x1010 gives 0x1008, and p = 0x100C gives 0x1000. The value returned is
    // WxInterlockedAdd's result minus 1, and fcr deletes when it is 0.
    uint dwCurrRef = WxInterlockedAdd(((uint*)(((int)p - 8) & ~7)), -1) - 1;
    return dwCurrRef;
  }

  public static unsafe void ffh(COMPASSROLE* p)
  {
    // ffm tears the object down with flag 0, so it keeps the memory, which delete(p, 0) then
    // frees.
    ffm(p, 0);
    delete(p, 0);
  }

  public static unsafe uint ffi(COMPASSROLE* p)
  {
    // Same counter word as ffg, incremented; ffj, ffl, fhw and fhy use the identical layout for
    // their types.
    uint dwCurrRef = WxInterlockedAdd((uint*)(((int)p - 8) & ~7), 1) + 1;
    return dwCurrRef;
  }

  public static unsafe uint ffj(COMPASSROCK* p)
  {
    uint dwCurrRef = WxInterlockedAdd((uint*)(((int)p - 8) & ~7), -1) - 1;
    return dwCurrRef;
  }

  public static unsafe void ffk(COMPASSROCK* p)
  {
    ffn(p, 0);
    delete(p, 0);
  }

  public static unsafe uint ffl(COMPASSROCK* p)
  {
    uint dwCurrRef = WxInterlockedAdd((uint*)(((int)p - 8) & ~7), 1) + 1;
    return dwCurrRef;
  }

  public static unsafe void* ffm(COMPASSROLE* c, uint e)
  {
    ffo(c);
    if ((e & 1) != 0)
      delete(c);
    return c;
  }

  public static unsafe void* ffn(COMPASSROCK* c, uint e)
  {
    ffp(c);
    if ((e & 1) != 0)
      delete(c);
    return c;
  }

  public static unsafe an* ffr(mk* c)
  {
    return (an*)c;
  }

  public static unsafe int* ffs(mk* c)
  {
    // The int field comes right after the an at offset 0, at offset 4.
    var pdw = (int*)((int)c + 4);
    return pdw;
  }

  public static unsafe an* ffu(mn* c)
  {
    return (an*)c;
  }

  public static unsafe int* ffv(mn* c)
  {
    var pdw = (int*)((int)c + 4);
    return pdw;
  }

  public static unsafe byte* ffw(int* punValue, byte* pabyBuffer)
  {
    int nValue = 0;
    uint uOffset = 0;

    // Each byte with the high bit set continues the value and contributes its low bits at a shift
    // 7 higher than the byte before; the first byte without the high bit ends it. A single byte
    // 0x05 gives 5 and returns pabyBuffer + 1.
    while ((*pabyBuffer & 0x80) != 0)
    {
      nValue |= (int)((*pabyBuffer++ + 1 & 0x7F) << (int)uOffset);
      uOffset += 7;
    }

    // The final byte's low 7 bits go in at the current shift, and the returned pointer is one past
    // that byte.
    nValue |= (int)((*pabyBuffer & 0x7F) << (int)uOffset);
    pabyBuffer++;
    *punValue = nValue;

    return pabyBuffer;
  }

  public static unsafe void fgs(mz* c)
  {
    fhd((nk*)c);
  }

  public static unsafe void fgt(my* c)
  {
    fhi((nl*)c);
  }

  public static unsafe int fgu(kb* c)
  {
    var nSize = *(int*)(((int)c) + 8);
    return nSize;
  }

  public static unsafe kc* fgv(kb* c, int nIndex)
  {
    var pImpl = *(int*)c + nIndex * 4;
    return (kc*)pImpl;
  }

  public static unsafe Biz.IPersistCoordinator* fgw(eg* c)
  {
    int pdoc = *((int*)c);
    return (Biz.IPersistCoordinator*)pdoc;
  }

  public static unsafe Biz.IPersistCoordinator** fgx(fo* c)
  {
    dpz(c);
    return (Biz.IPersistCoordinator**)c;
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe ka* fgy(ka* c, ka* r)
  {
    *(int*)c = *(int*)r;
    // Copying a ka adds a reference through fhl, which fgz releases again through fhk.
    fhl(c);
    return c;
  }

  public static unsafe void fgz(ka* c)
  {
    fhk(c);
  }

  public static unsafe PAPER_TYPE_PAGE* fha(ka* c)
  {
    int handle = *(int*)c;
    return (PAPER_TYPE_PAGE*)handle;
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe mz* fhb(mz* c)
  {
    fhm((nk*)c);
    return c;
  }

  public static unsafe IPaperElementBox* fhc(mz* c)
  {
    int pIFace = *(int*)c;
    return (IPaperElementBox*)pIFace;
  }

  public static unsafe void fhd(nk* c)
  {
    fhn(c);
  }

  public static unsafe IPaperElementBox** fhe(nk* c)
  {
    fhn(c);
    return (IPaperElementBox**)c;
  }

  public static unsafe IPaperElement* fhf(kc* c)
  {
    int pImpl = *(int*)c;
    return (IPaperElement*)pImpl;
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe my* fhg(my* c)
  {
    fho((nl*)c);
    return c;
  }

  public static unsafe IPaperElementText* fhh(my* c)
  {
    int pIFace = *(int*)c;
    return (IPaperElementText*)pIFace;
  }
    
  public static unsafe void fhi(nl* c)
  {
    fhp(c);
  }

  public static unsafe IPaperElementText** fhj(nl* c)
  {
    fhp(c);
    return (IPaperElementText**)c;
  }

  public static unsafe void fhk(ka* c)
  {
    if (*(int*)c != 0)
    {
      if (fhw((PAPER_TYPE_PAGE*)(*(int*)c)) == 0)
        fhx((PAPER_TYPE_PAGE*)(*(int*)c));
      *(int*)c = 0;
    }
  }
  
  public static unsafe void fhl(ka* c)
  {
    if (*(int*)c != 0)
      fhy((PAPER_TYPE_PAGE*)(*(int*)c));
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe nk* fhm(nk* c)
  {
    *(int*)c = (int)fhr();
    return c;
  }

  public static unsafe void fhn(nk* c)
  {
    // fhr is null: an empty slot is left alone, while a held pointer goes to fhq and the slot is
    // cleared. fhe calls this before returning the slot's address, so the slot can be refilled as
    // an out parameter.
    if (*(int*)c != (int)fhr())
    {
      fhq(*(int*)c);
      *(int*)c = (int)fhr();
    }
  }

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe nl* fho(nl* c)
  {
    *(int*)c = (int)fht();
    return c;
  }

  public static unsafe void fhp(nl* c)
  {
    if (*(int*)c != (int)fht())
    {
      fhs(*(int*)c);
      *(int*)c = (int)fht();
    }
  }

  public static unsafe IPaperElementBox* fhr()
  {
    return null;
  }

  public static unsafe IPaperElementText* fht()
  {
    return null;
  }

  public static unsafe uint fhw(PAPER_TYPE_PAGE* p)
  {
    uint dwCurrRef = WxInterlockedAdd((uint*)(((int)p - 8) & ~7), -1) - 1;
    return dwCurrRef;
  }

  public static unsafe void fhx(PAPER_TYPE_PAGE* p)
  {
    fhz(p, 0);
    delete(p, 0);
  }

  public static unsafe uint fhy(PAPER_TYPE_PAGE* p)
  {
    uint dwCurrRef = WxInterlockedAdd((uint*)(((int)p - 8) & ~7), 1) + 1;
    return dwCurrRef;
  }

  public static unsafe void* fhz(PAPER_TYPE_PAGE* c, uint e)
  {
    fia(c);
    if ((e & 1) != 0)
      delete(c);
    return c;
  }

  public static unsafe void fib(kb* c)
  {
    fic(c);
  }
  
  public static unsafe void fic(kb* c)
  {
    if (*(int*)c != 0)
    {
      // Same teardown as fci for kc slots: each element is released through fif, then the buffer
      // is freed.
      fid((kc*)*(int*)c, *(int*)(((int)c) + 8));
      fie((kc*)*(int*)c);
      *(int*)c = 0;
    }
  }
  
  public static unsafe void fid(kc* p, int n)
  {
    while (n-- > 0)
      fif(p++, 0);
  }

  public static unsafe void fie(kc* p)
  {
    dua((byte*)p);
  }
  public static unsafe void fig(kc* c)
  {
    fih((kd*)c);
  }

  public static unsafe void* fif(kc* c, uint e)
  {
    fig(c);
    if ((e & 1) != 0)
      delete(c);
    return c;
  }

  public static unsafe void fih(kd* c)
  {
    fii(c);
  }

  public static unsafe void fii(kd* c)
  {
    // Same clear-if-held pattern as fhn, with fik (null) as the empty value and fij doing the
    // release.
    if (*(int*)c != (int)fik())
    {
      fij(*(int*)c);
      *(int*)c = (int)fik();
    }
  }

  public static unsafe IPaperElement* fik()
  {
    return null;
  }
}
