unsafe partial class Module
{
  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe CWxBstr* cvp(CWxBstr* c)
  {
    // Builds on db: dbp stores dht's value as the string pointer, which fil reads back.
    dbp((db*)c);
    return c;
  }

  public static unsafe ushort* fil(CWxBstr* c)
  {
    int pwz = *(int*)c;
    return (ushort*)pwz;
  }

  public static unsafe uint fim(ah* c, ushort* pwzKey, uint unSeed)
  {
    uint dwHash = unSeed;
    
    while (*pwzKey != 0)
    {
      // Runs once per UTF-16 unit with uint wrap-around, so an empty string returns the seed. Seed
      // 0 and "A" (65): 0 * 214013 + 2531011 = 2531011, xor 0, then xor 65 gives 2530946.
      dwHash = ((dwHash * 214013u) + 2531011u) ^ (dwHash << 5) ^ *pwzKey++;
    }

    return dwHash;
  }

  public static unsafe bool fin(aj* c, ushort* pwz1, ushort* pwz2)
  {
    // True only when wcscmp reports the two strings equal.
    byte fMatch = (byte)(0 == wcscmp(pwz1, pwz2) ? 1 : 0);
    return fMatch != 0;
  }

  public static unsafe int cws(ushort* p1, ushort* p2)
  {
    int nResult = wcscmp(p1, p2);
    return nResult;
  }

  //
  // CWxTime
  //

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe CWxTime* cxp(CWxTime* c, CWxTime* r)
  {
    *(double*)c = *(double*)r;
    return c;
  }

  public static unsafe bool fio(CWxTime* c, ushort* pwzDateTime, short* ptz)
  {
    *(double*)c = WxParseIsoDateTime(ptz, pwzDateTime, false, false, false);
    // Parse failure shows up as NaN in the stored value; any other value counts as success, and on
    // failure the NaN stays in c.
    byte fSucceeded = (byte)(0 == _isnan(*(double*)c) ? 1 : 0);
    return fSucceeded != 0;
  }

  //
  // CWxVariant
  //

  public static unsafe CWxVariant* cyh(CWxVariant* c, IUnknown* punkVal)
  {
    // jtk clears the old variant contents before jti stores punkVal.
    jtk((tagVARIANT*)c);
    jti((tagVARIANT*)c, punkVal);
    return c;
  }

  public static unsafe void fip(CWxVariant* c)
  {
    jtk((tagVARIANT*)c);
  }

  //
  // CWxVariant
  //

  [System.Runtime.CompilerServices.SpecialName]
  public static unsafe CWxVariant* cyi(CWxVariant* c, IUnknown* punkVal)
  {
    var dw = cyh(c, punkVal);
    return dw;
  }

  public static unsafe int fis(byte* p)
  {
    int nLen;
    
    // The mask keeps the top six bits, so 0xD800 to 0xDBFF match as a high surrogate. D83D
    // followed by DE00 gives 4 bytes, while a high surrogate followed by anything else counts as
    // 2.
    if ((*(ushort*)p & 0xFFFFFC00) == 0xD800)
    {
      if ((*(ushort*)(((int)p) + 2) & 0xFFFFFC00) == 0xDC00)
      {
        nLen = sizeof(ushort) * 2;                  // Surrogate pair.
      }
      else
      {
        nLen = sizeof(ushort);                      // Simple high surrogate.
      }
    }
    else
    {
      nLen = sizeof(ushort);                        // Simple character.
    }

    return nLen;
  }

  public static unsafe int fit(byte* pStart, byte* p)
  {
    var p0 = p;

    // Walks back one character from p and returns the number of bytes stepped. From pStart + 5
    // with a pair in the first 4 bytes, p rounds down to pStart + 4, steps back 4, and 5 is
    // returned; at pStart it returns 0.
    if (((int)p - (int)pStart & 1) != 0)              // Makes even.
      p = (byte*)((int)p - 1);

    if (!((uint)((int)p - (int)pStart) < (uint)sizeof(ushort) * 2) &&
        (*(ushort*)(((int)p) - sizeof(ushort) * 1) & 0xFFFFFC00) == 0xDC00 &&
        (*(ushort*)(((int)p) - sizeof(ushort) * 2) & 0xFFFFFC00) == 0xD800)
    {
      p = (byte*)((int)p - (sizeof(ushort) * 2));
    }
    else if (!((uint)((int)p - (int)pStart) < (uint)sizeof(ushort)))
    {
      p = (byte*)((int)p - sizeof(ushort));
    }

    int dwOffset = (int)((int)p0 - (int)p);

    return dwOffset;
  }

  public static unsafe uint fiu(byte* p)
  {
    int nCodePoint;
    
    // Any unit outside 0xD800 to 0xDFFF is its own code point. A high surrogate followed by a low
    // one combines: D83D DE00 gives (0x3D << 10 | 0x200) + 0x10000 = 0x1F600. A lone low or
    // unpaired high surrogate yields 0xFFFD.
    if ((*(ushort*)p & 0xF800) != 0xD800)
    {
      nCodePoint = *(ushort*)p;
    }
    else if ((*(ushort*)p & 0xFFFFFC00) == 0xD800)
    {
      if ((*(ushort*)(((int)p) + 2) & 0xFFFFFC00) == 0xDC00)
      {
        nCodePoint = (((((*(ushort*)p & 0x3FF) << 10) | (*(ushort*)(((int)p) + 2) & 0x3FF)) + 0x10000));
      }
      else
      {
        nCodePoint = 0xFFFD;
      }
    }
    else
    {
      nCodePoint = 0xFFFD;
    }
    
    return (uint)nCodePoint;
  }
}
