/*
 * Static helpers that construct, copy, reset and dispose native strings, buffers, variants and
 * COM-style object pointers, all through raw pointers. Each wrapper struct is read as a
 * pointer-sized slot at its start, or at fixed byte offsets. Most Dispose methods forward to a
 * Free or Release routine for the matching kind of handle. The Free helpers defined here check the
 * slot for null, release what it points to and then null the slot, so a second call does nothing.
 * Two growable arrays, one of 4-byte reference entries and one of 16-byte variants, share one
 * layout: an item pointer at offset 0, the capacity at offset 4 and the count at offset 8. The
 * Reserve, Insert and Remove helpers keep these three fields in step, while copies add a reference
 * and a property entry is torn down when its count reaches zero.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using Garviria.Mapi;
using Garviria.Palm;

internal unsafe partial class Module
{
    /// <summary>
    /// Calls PalmDLLShimDeinit; the pointed-to structure itself is not read.
    /// </summary>
    public static void DisposeShimInitialization( DLLShimInitialization* b )
    {
        PalmDLLShimDeinit();
    }

    public static void FreeStringA( StringA* b )
    {
        // The wrapper's first field is its heap pointer; nulling it after MemFree makes a repeated
        // free or dispose a no-op.
        void* text = *(void**)b;
        if ( text != null )
        {
            MemFree( text );
            *(void**)b = null;
        }
    }

    public static void AllocateHGlobalBuffer( HGlobalBuffer* b, uint nChars )
    {
        // Any earlier block is released first, so reallocating the same wrapper does not lose
        // track of its old memory.
        FreeHGlobalBuffer( b );
        // Two bytes per UTF-16 unit plus two for a terminating zero: nChars 10 gives 22 bytes.
        IntPtr memory = Marshal.AllocHGlobal( (int)nChars * 2 + 2 );
        *(void**)b = memory.ToPointer();
    }

    public static void DisposeHGlobalBuffer( HGlobalBuffer* b )
    {
        FreeHGlobalBuffer( b );
    }

    public static void FreeHGlobalBuffer( HGlobalBuffer* b )
    {
        void* memory = *(void**)b;
        if ( memory != null )
        {
            // Marshal.FreeHGlobal pairs with the AllocHGlobal in AllocateHGlobalBuffer, and the
            // nulled slot makes a dispose after an explicit free harmless.
            Marshal.FreeHGlobal( new IntPtr( memory ) );
            *(void**)b = null;
        }
    }

    public static void DisposeStringW( StringW* b )
    {
        // StringW has the same single-pointer layout as HGlobalBuffer, so it is released the same
        // way.
        FreeHGlobalBuffer( (HGlobalBuffer*)b );
    }

    public static StringA* ConstructStringA( StringA* b, uint nChars )
    {
        *(void**)b = null;
        // The slot was just nulled, so FreeStringA finds nothing to free; then nChars + 1 bytes
        // are reserved to leave room for a terminator.
        FreeStringA( b );
        *(void**)b = MemAlloc( nChars + 1u );
        return b;
    }

    public static StringA* ConstructStringA( StringA* b, sbyte* pszString )
    {
        *(void**)b = null;
        // The length is measured before allocating, so the copy and its terminator fit exactly: a
        // 5-character string gets 6 bytes.
        uint length = strlen( pszString );
        FreeStringA( b );
        sbyte* text = (sbyte*)MemAlloc( length + 1u );
        *(sbyte**)b = text;
        strcpy( text, pszString );
        return b;
    }

    public static sbyte* GetStringA( StringA* b )
    {
        // Returns the raw pointer while the wrapper keeps ownership of it.
        return *(sbyte**)b;
    }

    public static void DisposeStringA( StringA* b )
    {
        FreeStringA( b );
    }

    public static void FreeGlobalMemory( GlobalMemoryHandle* b )
    {
        // The global handle sits at offset 0 and the locked pointer at offset 4; the lock is
        // undone before the handle is freed, and each field is nulled as it is released.
        void** locked = (void**)( (byte*)b + 4 );
        if ( *locked != null )
        {
            GlobalUnlock( b );
            *locked = null;
        }

        void* handle = *(void**)b;
        if ( handle != null )
        {
            GlobalFree( handle );
            *(void**)b = null;
        }
    }

    public static void DisposeMapiBuffer( CMhBuffer* b )
    {
        FreeMapiBuffer( b );
    }

    public static void DisposeMapiObjectPtr( MapiObjectPtr* b )
    {
        ReleaseMapiObjectPtr( b );
    }

    public static void DisposePropValueBuffer( PropValueBuffer* b )
    {
        // Like the entry-list, row-set, prop-array, problem, restriction, sort-order and prop-tag
        // buffers, this is released by FreeMapiBuffer as a CMhBuffer.
        FreeMapiBuffer( (CMhBuffer*)b );
    }

    public static void DisposeMapiBstr( CMhBstr* b )
    {
        // Frees the BSTR with SysFreeString only when one is held.
        ushort* text = *(ushort**)b;
        if ( text != null )
        {
            SysFreeString( text );
        }
    }

    public static _GUID* AllocateGuid( CMhBuffer* b, Guid guid )
    {
        // The 16 bytes are obtained through AllocateMapiBuffer on b rather than from the caller,
        // and the bytes of Guid.ToByteArray are copied in unchanged.
        _GUID* result = (_GUID*)AllocateMapiBuffer( b, 16u );
        byte[] bytes = guid.ToByteArray();
        Marshal.Copy( bytes, 0, new IntPtr( result ), 16 );
        return result;
    }

    public static void DisposeEntryListBuffer( EntryListBuffer* b )
    {
        FreeMapiBuffer( (CMhBuffer*)b );
    }

    public static void DisposeRowSetBuffer( RowSetBuffer* b )
    {
        FreeMapiBuffer( (CMhBuffer*)b );
    }

    public static void DisposeMapiAllocation( MapiAllocation* b )
    {
        FreeMapiAllocation( b );
    }

    public static void FreeMapiAllocation( MapiAllocation* b )
    {
        // The slot is nulled after FreeMapiAllocationMemory, so a later dispose does nothing.
        void* memory = *(void**)b;
        if ( memory != null )
        {
            FreeMapiAllocationMemory( memory );
            *(void**)b = null;
        }
    }

    public static void DisposeMapiTablePtr( MapiTablePtr* b )
    {
        ReleaseMapiTablePtr( b );
    }

    public static void DisposePropArrayBuffer( PropArrayBuffer* b )
    {
        FreeMapiBuffer( (CMhBuffer*)b );
    }

    public static void DisposeMapiFolderPtr( MapiFolderPtr* b )
    {
        ReleaseMapiFolderPtr( b );
    }

    public static void DisposeMapiMessagePtr( MapiMessagePtr* b )
    {
        ReleaseMapiMessagePtr( b );
    }

    public static void DisposeMapiSessionPtr( MapiSessionPtr* b )
    {
        ReleaseMapiSessionPtr( b );
    }

    // Report every property that MAPI SetProps could not write, then fail.
    public static void ThrowSetPropsProblems( FieldMap pFieldMap, _SPropProblemArray* pSPropProblemArray, string operation )
    {
        StringBuilder message = new StringBuilder();
        message.AppendFormat( "MAPI SetProps ({0}) had problems with the following properties:\r\n", operation );

        // The array starts with a 32-bit problem count; entries begin 8 bytes in and are 12 bytes
        // apart, each read as a property tag at its start and an error code 4 bytes after.
        uint problemCount = *(uint*)pSPropProblemArray;
        byte* problem = (byte*)pSPropProblemArray + 8;

        for ( uint i = 0; i < problemCount; i++, problem += 12 )
        {
            uint propTag = *(uint*)problem;
            int scode = *(int*)( problem + 4 );

            // Known tags are reported by field name; others fall back to a name made from the tag
            // in eight hex digits, so tag 0x12345678 is shown as mapi:proptag_12345678.
            Garviria.Data.FieldId field = pFieldMap.PropTagToFieldId( propTag );
            if ( field != null )
            {
                message.AppendFormat( "{0}: 0x{1:X8}\r\n", field.Name, scode );
            }
            else
            {
                message.AppendFormat( "mapi:proptag_{0:X8}: 0x{1:X8}\r\n", propTag, scode );
            }
        }

        // Always throws, even when the count is zero, in which case the message holds only its
        // heading line.
        throw new MapiException( message.ToString(), 0x80004005u );
    }

    public static void DisposeProblemBuffer( ProblemBuffer* b )
    {
        FreeMapiBuffer( (CMhBuffer*)b );
    }

    public static void DisposeMapiStorePtr( MapiStorePtr* b )
    {
        ReleaseMapiStorePtr( b );
    }

    public static CMhBstr* AssignMapiBstr( CMhBstr* b, string @string )
    {
        // The previous BSTR is freed before the new one is stored, so the slot never keeps two
        // strings; the same wrapper is returned for chaining.
        ushort* old = *(ushort**)b;
        if ( old != null )
        {
            SysFreeString( old );
        }

        *(ushort**)b = (ushort*)Marshal.StringToBSTR( @string ).ToPointer();
        return b;
    }

    public static void DisposeMapiBstrA( CMhBstrA* b )
    {
        ushort* text = *(ushort**)b;
        if ( text != null )
        {
            SysFreeString( text );
        }
    }

    public static void DisposeMapiAttachPtr( MapiAttachPtr* b )
    {
        ReleaseMapiAttachPtr( b );
    }

    public static void DisposeMapiStreamPtr( MapiStreamPtr* b )
    {
        ReleaseMapiStreamPtr( b );
    }

    public static void DisposeRestrictionBuffer( RestrictionBuffer* b )
    {
        FreeMapiBuffer( (CMhBuffer*)b );
    }

    public static RestrictionBuffer* ConstructRestrictionBuffer( RestrictionBuffer* b )
    {
        *(void**)b = null;
        return b;
    }

    public static _SRestriction* DetachRestriction( RestrictionBuffer* b )
    {
        // Hands the restriction to the caller: the slot is nulled, so a later dispose of the
        // buffer no longer refers to it.
        _SRestriction* restriction = *(_SRestriction**)b;
        *(void**)b = null;
        return restriction;
    }

    public static _SRestriction* GetRestriction( RestrictionBuffer* b )
    {
        return *(_SRestriction**)b;
    }

    public static bool WaitForHandle( WaitHandle waitHandle, int millisecondsTimeout )
    {
        IntPtr handle = waitHandle.Handle;
        // WaitForSingleObject returns 0 only when the handle is signalled, so a timeout or failure
        // gives false; a timeout of -1 becomes 0xFFFFFFFF after the cast, which waits without
        // limit.
        return WaitForSingleObject( handle.ToPointer(), (uint)millisecondsTimeout ) == 0u;
    }

    public static void DisposeAddressBookPtr( AddressBookPtr* b )
    {
        ReleaseAddressBookPtr( b );
    }

    public static void DisposeSortOrderBuffer( SortOrderBuffer* b )
    {
        FreeMapiBuffer( (CMhBuffer*)b );
    }

    public static void DisposePropTagBuffer( PropTagBuffer* b )
    {
        FreeMapiBuffer( (CMhBuffer*)b );
    }

    public static void DisposeMessageStorePtr( MessageStorePtr* b )
    {
        ReleaseMessageStorePtr( b );
    }

    public static ushort* AllocBstr( ushort* pwz )
    {
        // A null input gives null rather than an allocation; otherwise SysAllocString makes an
        // independent copy.
        if ( pwz != null )
        {
            return SysAllocString( pwz );
        }

        return null;
    }

    public static CWxBstr* ConstructBstr( CWxBstr* b )
    {
        *(void**)b = null;
        return b;
    }

    public static CWxBstr* ConstructBstr( CWxBstr* b, CWxBstr* r )
    {
        *(ushort**)b = AllocBstr( *(ushort**)r );
        return b;
    }

    public static CWxBstr* ConstructBstr( CWxBstr* b, ushort* handle, bool bCopy )
    {
        *(ushort**)b = AllocBstr( handle );
        return b;
    }

    public static ushort* BstrValue( CWxBstr* b )
    {
        return *(ushort**)b;
    }

    public static CWxBytes* ConstructBytes( CWxBytes* b, CWxBytes* str )
    {
        // The data block is shared rather than copied: both wrappers point at it, and SharedAddRef
        // records the extra holder; CopySharedBlob and CopySharedString do the same.
        void* data = *(void**)str;
        *(void**)b = data;
        if ( data != null )
        {
            SharedAddRef( data );
        }

        return b;
    }

    public static CWxVariant* ConstructVariant( CWxVariant* b, CWxVariant* rv )
    {
        // The storage is initialised before the copy, so CopyVariantFrom always starts from a
        // blank variant; the other constructors follow the same order.
        InitVariantStorage( (tagVARIANT*)b );
        CopyVariantFrom( (tagVARIANT*)b, (tagVARIANT*)rv );
        return b;
    }

    public static CWxVariant* ConstructVariant( CWxVariant* b, short sVal, ushort vt )
    {
        InitVariantStorage( (tagVARIANT*)b );
        SetVariantValue( (tagVARIANT*)b, sVal, vt );
        return b;
    }

    public static CWxVariant* ConstructVariant( CWxVariant* b )
    {
        InitVariantStorage( (tagVARIANT*)b );
        SetVariantValue( (tagVARIANT*)b );
        return b;
    }

    public static CWxVariant* ConstructVariant( CWxVariant* b, bool bVal )
    {
        InitVariantStorage( (tagVARIANT*)b );
        SetVariantValue( (tagVARIANT*)b, bVal );
        return b;
    }

    public static void DisposeVariant( CWxVariant* b )
    {
        ClearVariantValue( (tagVARIANT*)b );
    }

    public static void DisposeBstr( CWxBstr* b )
    {
        FreeBstrCore( (BstrCore*)b );
    }

    public static void DisposeUnknownPtr( UnknownPtr* b )
    {
        ReleaseUnknownPtrCore( (UnknownPtrCore*)b );
    }

    public static void DisposeDispatchPtr( DispatchPtr* b )
    {
        ReleaseDispatchPtrCore( (DispatchPtrCore*)b );
    }

    public static void DisposeStoragePtr( StoragePtr* b )
    {
        ReleaseStoragePtrCore( (StoragePtrCore*)b );
    }

    public static void DisposeStreamPtr( StreamPtr* b )
    {
        ReleaseStreamPtrCore( (StreamPtrCore*)b );
    }

    public static void DisposeEnumUnknownPtr( EnumUnknownPtr* b )
    {
        ReleaseEnumUnknownPtrCore( (EnumUnknownPtrCore*)b );
    }

    public static void FreeBstrCore( BstrCore* b )
    {
        ushort* text = *(ushort**)b;
        // The slot is nulled after SysFreeString, which is what lets ResetBstrCore hand it back
        // empty.
        if ( text != null )
        {
            SysFreeString( text );
            *(ushort**)b = null;
        }
    }

    public static SharedBlob* CopySharedBlob( SharedBlob* b, SharedBlob* str )
    {
        void* data = *(void**)str;
        *(void**)b = data;
        if ( data != null )
        {
            SharedAddRef( data );
        }

        return b;
    }

    public static SharedString* CopySharedString( SharedString* b, SharedString* str )
    {
        void* data = *(void**)str;
        *(void**)b = data;
        if ( data != null )
        {
            SharedAddRef( data );
        }

        return b;
    }

    public static void DisposeObjectPtrCore( ObjectPtrCore* b )
    {
        ReleaseObjectPtrCore( b );
    }

    public static ushort* BstrHandle( CWxBstr* b )
    {
        return *(ushort**)b;
    }

    // A variant carries an extended type when its marker matches the hash of its type.
    public static bool HasTypeMarker( tagVARIANT* pvt )
    {
        ushort vt = *(ushort*)pvt;
        // The marker is the 32-bit value at offset 4, compared with (vt * 214013 + 2531011) ^ (vt
        // << 5); for vt 8 that is 4243115 ^ 256 = 4243371.
        return *(int*)( (byte*)pvt + 4 ) == ( vt * 214013 + 2531011 ^ vt << 5 );
    }

    public static uint GetVariantType( tagVARIANT* pvt )
    {
        ushort vt = *(ushort*)pvt;

        // Only the four listed codes gain bit 16 when the marker matches, so vt 8 with marker
        // 4243371 reports 0x10008 = 65544; any other code, or a missing marker, comes back
        // unchanged.
        if ( HasTypeMarker( pvt ) )
        {
            switch ( vt )
            {
                case 8:
                case 30:
                case 72:
                case 4095:
                    return 0x10000u | vt;
            }
        }

        return vt;
    }

    public static uint VariantTypeOf( CWxVariant* b )
    {
        return GetVariantType( (tagVARIANT*)b );
    }

    public static void DisposeOutlookApplicationPtr( OutlookApplicationPtr* b )
    {
        ReleaseOutlookApplicationPtrCore( (OutlookApplicationPtrCore*)b );
    }

    public static void DisposeObjPropPtr( ObjPropPtr* b )
    {
        ReleaseObjPropPtrCore( (ObjPropPtrCore*)b );
    }

    public static void DisposeWxStreamPtr( WxStreamPtr* b )
    {
        ReleaseWxStreamPtrCore( (WxStreamPtrCore*)b );
    }

    // Join the list entries into a ';' separated BSTR.
    public static ushort* JoinToBstr( ArrayList list )
    {
        StringBuilder text = new StringBuilder();

        for ( int i = 0; i < list.Count; i++ )
        {
            // The separator goes only between entries: a, b, c gives "a;b;c", and an empty list
            // gives an empty string.
            if ( text.Length > 0 )
            {
                text.Append( ';' );
            }

            // Every entry must be non-null, since ToString is called on each one.
            text.Append( list[i].ToString() );
        }

        // Marshal.StringToBSTR allocates the result, so the caller owns it and must free it with
        // SysFreeString or Marshal.FreeBSTR.
        IntPtr bstr = Marshal.StringToBSTR( text.ToString() );
        return (ushort*)bstr.ToPointer();
    }

    public static void DisposeOutlookNameSpacePtr( OutlookNameSpacePtr* b )
    {
        ReleaseOutlookNameSpacePtrCore( (OutlookNameSpacePtrCore*)b );
    }

    public static void DisposeOutlookItemsPtr( OutlookItemsPtr* b )
    {
        ReleaseOutlookItemsPtrCore( (OutlookItemsPtrCore*)b );
    }

    public static void DisposeOutlookItemPtr( OutlookItemPtr* b )
    {
        ReleaseOutlookItemPtrCore( (OutlookItemPtrCore*)b );
    }

    public static void DisposeOutlookFoldersPtr( OutlookFoldersPtr* b )
    {
        ReleaseOutlookFoldersPtrCore( (OutlookFoldersPtrCore*)b );
    }

    public static void DisposeOutlookFolderPtr( OutlookFolderPtr* b )
    {
        ReleaseOutlookFolderPtrCore( (OutlookFolderPtrCore*)b );
    }

    public static void DisposeOutlookExplorerPtr( OutlookExplorerPtr* b )
    {
        ReleaseOutlookExplorerPtrCore( (OutlookExplorerPtrCore*)b );
    }

    public static ushort** ResetBstrCore( BstrCore* b )
    {
        // Frees the current BSTR and returns the now-null slot as a ushort**, so a new BSTR can be
        // written straight into the wrapper.
        FreeBstrCore( b );
        return (ushort**)b;
    }

    public static void DisposeSharedString( SharedString* b )
    {
        ReleaseSharedString( b );
    }

    public static ushort* SharedStringValue( SharedString* b )
    {
        return *(ushort**)b;
    }

    public static ObjPropPtr* ConstructObjPropPtr( ObjPropPtr* b )
    {
        *(void**)b = null;
        return b;
    }

    public static Odb.IObjProp* GetObjProp( ObjPropPtr* b )
    {
        return *(Odb.IObjProp**)b;
    }

    public static void DisposeObjPropPtrCore( ObjPropPtrCore* b )
    {
        ReleaseObjPropPtrCore( b );
    }

    public static Odb.IObjProp** ResetObjPropPtr( ObjPropPtrCore* b )
    {
        // Releases whatever the slot holds first, then hands back the slot's address as a typed
        // double pointer; ResetWxStreamPtr and ResetValuesetPtr work the same way.
        ReleaseObjPropPtrCore( b );
        return (Odb.IObjProp**)b;
    }

    public static void DisposeWxStreamPtrCore( WxStreamPtrCore* b )
    {
        ReleaseWxStreamPtrCore( b );
    }

    public static Stm.IWxStream** ResetWxStreamPtr( WxStreamPtrCore* b )
    {
        ReleaseWxStreamPtrCore( b );
        return (Stm.IWxStream**)b;
    }

    public static MSOutlook.MAPIFolder* GetOutlookFolder( OutlookFolderPtr* b )
    {
        return *(MSOutlook.MAPIFolder**)b;
    }

    public static void ReleaseSharedString( SharedString* b )
    {
        void* data = *(void**)b;
        if ( data != null )
        {
            // The slot is nulled after SharedRelease, so this wrapper drops its reference only
            // once.
            SharedRelease( data );
            *(void**)b = null;
        }
    }

    public static void DisposeRecordPtr( RecordPtr* b )
    {
        ReleaseRecordPtrCore( (RecordPtrCore*)b );
    }

    public static void DisposeFieldPtr( FieldPtr* b )
    {
        ReleaseFieldPtrCore( (FieldPtrCore*)b );
    }

    public static void DisposeRecordSetPtr( RecordSetPtr* b )
    {
        ReleaseRecordSetPtrCore( (RecordSetPtrCore*)b );
    }

    public static void DisposeFieldSetPtr( FieldSetPtr* b )
    {
        ReleaseFieldSetPtrCore( (FieldSetPtrCore*)b );
    }

    public static void DisposeColumnPtr( ColumnPtr* b )
    {
        ReleaseColumnPtrCore( (ColumnPtrCore*)b );
    }

    public static void DisposeColumnSetPtr( ColumnSetPtr* b )
    {
        ReleaseColumnSetPtrCore( (ColumnSetPtrCore*)b );
    }

    public static void DisposeIndexPtr( IndexPtr* b )
    {
        ReleaseIndexPtrCore( (IndexPtrCore*)b );
    }

    public static void DisposeObjectPtr( ObjectPtr* b )
    {
        ReleaseObjectPtrCore( (ObjectPtrCore*)b );
    }

    public static uint AddRefObjectRoot( CWxComObjectRoot* b )
    {
        // The reference count is the 32-bit field at offset 4; one is added to WxInterlockedAdd's
        // result to give the returned count.
        return WxInterlockedAdd( (uint*)( (byte*)b + 4 ), 1 ) + 1u;
    }

    public static bool ObjectRootIsReady( CWxComObjectRoot* b )
    {
        // Returns true whatever the object holds.
        return true;
    }

    public static void DisposePropsetChildPtr( PropsetChildPtr* b )
    {
        ReleasePropsetChildPtrCore( (PropsetChildPtrCore*)b );
    }

    public static void ClearPropset( CDbPropset* b )
    {
        // Clears the property map at offset 16 and zeroes the 32-bit fields at 88 and 92; the
        // fields at 76 and 80 that PropsetCount reads are left unchanged.
        ClearPropertyMap( (PropertyMap*)( (byte*)b + 16 ) );
        *(int*)( (byte*)b + 88 ) = 0;
        *(int*)( (byte*)b + 92 ) = 0;
    }

    public static void DisposeMimeSourcePtr( MimeSourcePtr* b )
    {
        ReleaseMimeSourcePtrCore( (MimeSourcePtrCore*)b );
    }

    public static WXINTERFACEMAPENTRY* GetMimeInterfaceMap( CDbMime* b )
    {
        return MimeInterfaceEntries();
    }

    public static void DestroyMime( CDbMime* b )
    {
        // Parts are released in a fixed order: the reference vector at 124, the stream holder at
        // 136 and the stream pointer at 140, then the embedded property set; the content is
        // destroyed only when the byte at offset 120 is zero.
        ClearRefPtrVector( (RefPtrVector*)( (byte*)b + 124 ) );
        ReleaseMimeStream( (MimeStreamHolder*)( (byte*)b + 136 ) );
        ReleaseWxStreamPtrCore( (WxStreamPtrCore*)( (byte*)b + 140 ) );
        ClearPropset( (CDbPropset*)b );

        if ( *( (byte*)b + 120 ) == 0 )
        {
            DestroyMimeContent( b );
        }
    }

    public static uint GetMimePropertyCount( CDbMime* b )
    {
        // One more than the property set's count: 3 stored properties report 4.
        return PropsetCount( (CDbPropset*)b ) + 1u;
    }

    public static int MimeRename( CDbMime* b, ushort* pwzDst, ushort* pwzSrc, int fControl )
    {
        // Returns a fixed negative HRESULT, a failure code, without touching the object;
        // MimeGetSize, MimeRevert, the region locks and MimeClone do the same, while MimeCommit
        // reports success with 0.
        return -2147467263;
    }

    public static uint MimeFlags( CDbMime* b )
    {
        return *(uint*)( (byte*)b + 36 );
    }

    public static void SetMimeModified( CDbMime* b, int bValue )
    {
        *( (byte*)b + 25 ) = (byte)( bValue == 0 ? 0 : 1 );
    }

    public static int GetMimeModified( CDbMime* b )
    {
        return *( (byte*)b + 25 );
    }

    public static void DisposeMimeBufferRoot( CMimeBufferRoot* b )
    {
        // The root's source pointer lives 4 bytes in.
        ReleaseMimeSourcePtrCore( (MimeSourcePtrCore*)( (byte*)b + 4 ) );
    }

    public static int MimeGetSize( CDbMime* b, ulong* pullSize )
    {
        return -2147467263;
    }

    public static uint MimeOptions( CDbMime* b )
    {
        return *(uint*)( (byte*)b + 32 );
    }

    public static int MimeCommit( CDbMime* b, uint ulCommitFlags )
    {
        return 0;
    }

    public static int MimeRevert( CDbMime* b )
    {
        return -2147467263;
    }

    public static int MimeLockRegion( CDbMime* b, ulong ullOffset, ulong ulBytes, uint ulLockType )
    {
        return -2147467263;
    }

    public static int MimeUnlockRegion( CDbMime* b, ulong ullOffset, ulong ulBytes, uint ulLockType )
    {
        return -2147467263;
    }

    public static int MimeClone( CDbMime* b, Stm.IWxStream** ppstm )
    {
        return -2147467263;
    }

    public static void DisposeRefPtrVector( RefPtrVector* b )
    {
        FreeRefPtrVector( b );
    }

    public static void ClearRefPtrVector( RefPtrVector* b )
    {
        // FreeRefPtrVector releases the entries and the block but leaves capacity and count;
        // zeroing all three fields afterwards leaves a vector that ReserveRefPtrVector regrows
        // from nothing.
        FreeRefPtrVector( b );
        *(int*)b = 0;
        *(int*)( (byte*)b + 4 ) = 0;
        *(int*)( (byte*)b + 8 ) = 0;
    }

    // Remove nLen entries starting at nPos and return the index that follows them.
    public static int RemoveRefPtrRange( RefPtrVector* b, int nPos, int nLen )
    {
        byte* items = *(byte**)b;
        // Converts the index range to pointers at 4 bytes per entry and back: nPos 2 and nLen 3
        // remove entries 2 to 4 and return 2, where the old entry 5 now sits.
        RefPtr* next = RemoveRefPtrRange( b, (RefPtr*)( items + nPos * 4 ), (RefPtr*)( items + ( nPos + nLen ) * 4 ) );
        return (int)( ( (byte*)next - items ) >> 2 );
    }

    public static void DisposeMimeHeaderPtr( MimeHeaderPtr* b )
    {
        ReleaseMimeHeaderPtr( b );
    }

    public static void DisposeRefPtr( RefPtr* b )
    {
        ReleaseRefPtr( b );
    }

    public static WXINTERFACEMAPENTRY* GetEnumeratorInterfaceMap( MimeEnumerator* b )
    {
        return EnumeratorInterfaceEntries();
    }

    public static void DisposeMimePartPtr( MimePartPtr* b )
    {
        ReleaseMimePartPtrCore( (MimePartPtrCore*)b );
    }

    public static void FreeRefPtrVector( RefPtrVector* b )
    {
        RefPtr* items = *(RefPtr**)b;
        if ( items != null )
        {
            // Releases each of the count entries before freeing the block; capacity and count are
            // not reset here.
            DestroyRefPtrs( items, *(int*)( (byte*)b + 8 ) );
            FreeRefPtrArray( *(RefPtr**)b );
            *(void**)b = null;
        }
    }

    // Insert nRepeat copies of rValue before it and return the first inserted entry.
    public static RefPtr* InsertRefPtrs( RefPtrVector* b, RefPtr* it, RefPtr* rValue, int nRepeat )
    {
        // The position becomes an index before reserving, because a reallocation moves the storage
        // and would leave the pointer aiming into the freed block.
        int index = (int)( ( (byte*)it - *(byte**)b ) >> 2 );
        ReserveRefPtrVector( b, nRepeat + *(int*)( (byte*)b + 8 ) );

        int count = *(int*)( (byte*)b + 8 );
        byte* position = *(byte**)b + index * 4;
        // With count 5, index 2 and nRepeat 3, entries 2 to 4 move up to 5 to 7, slots 2 to 4 get
        // copies of rValue, and count becomes 8.
        memmove( position + nRepeat * 4, position, (uint)( ( count - index ) * 4 ) );
        ConstructRefPtrs( (RefPtr*)position, rValue, nRepeat );
        *(int*)( (byte*)b + 8 ) = count + nRepeat;

        // The result is recomputed from the current base, not from the caller's pointer.
        return (RefPtr*)( *(byte**)b + index * 4 );
    }

    // Remove the entries from first up to last and return the entry that follows them.
    public static RefPtr* RemoveRefPtrRange( RefPtrVector* b, RefPtr* first, RefPtr* last )
    {
        int removed = (int)( ( (byte*)last - (byte*)first ) >> 2 );
        int index = (int)( ( (byte*)first - *(byte**)b ) >> 2 );
        // The requested size is at most the count, which never exceeds the capacity, so this call
        // does not reallocate while the vector has storage, and first and last stay valid.
        ReserveRefPtrVector( b, *(int*)( (byte*)b + 8 ) - removed );

        int count = *(int*)( (byte*)b + 8 );
        byte* position = *(byte**)b + index * 4;
        // The removed entries are released first, then the tail slides down: taking 2 entries at
        // index 1 from 6 moves 3 entries and leaves the count at 4.
        DestroyRefPtrs( (RefPtr*)position, removed );
        memmove( position, position + removed * 4, (uint)( ( count - index - removed ) * 4 ) );
        *(int*)( (byte*)b + 8 ) = count - removed;

        return (RefPtr*)( *(byte**)b + index * 4 );
    }

    public static RefPtr* ConstructRefPtrs( RefPtr* pDst, RefPtr* r, int n )
    {
        byte* slot = (byte*)pDst;

        // Writes n copies of the one pointer r holds and adds a reference for each; the
        // destination is raw storage, so nothing is released first.
        for ( int i = 0; i < n; i++, slot += 4 )
        {
            if ( slot != null )
            {
                void* value = *(void**)r;
                *(void**)slot = value;
                AddRefRefPtr( value );
            }
        }

        return pDst;
    }

    public static void DestroyRefPtrs( RefPtr* p, int n )
    {
        byte* slot = (byte*)p;

        // Releases n consecutive 4-byte entries, leaving the storage itself in place.
        for ( int i = 0; i < n; i++, slot += 4 )
        {
            ReleaseRefPtr( (RefPtr*)slot );
        }
    }

    public static void FreeRefPtrArray( RefPtr* p )
    {
        byte* block = (byte*)p;
        // A block whose address has bit 2 set is freed from 4 bytes earlier, so 0x1004 is released
        // as 0x1000; other addresses are freed as given.
        if ( ( (long)p & 4 ) != 0 )
        {
            block = block - 4;
        }

        MemFree( block, 0 );
    }

    // Grow the storage to a power of two that holds at least nLen entries.
    public static void ReserveRefPtrVector( RefPtrVector* b, int nLen )
    {
        // Grows only when there is no storage yet or nLen exceeds the capacity; a smaller request
        // never shrinks the block.
        if ( *(void**)b == null || nLen > *(int*)( (byte*)b + 4 ) )
        {
            int count = *(int*)( (byte*)b + 8 );
            // The target is never below the current count, so existing entries always fit.
            if ( nLen <= count )
            {
                nLen = count;
            }

            // Counts the bits of nLen / 16; the capacity 1 << (bits + 4) is the smallest power of
            // two above nLen and at least 16: 15 gives 16, 16 gives 32, 40 gives 64.
            int remaining = nLen >> 4;
            int bits = 0;
            while ( remaining != 0 )
            {
                remaining = remaining >> 1;
                bits++;
            }

            int capacity = 1 << ( bits + 4 );
            void* items = MemAlloc( (uint)( capacity << 2 ), 0 );
            // Entries are copied as raw bytes with no AddRef because their references move to the
            // new block; the old block is then freed without releasing them.
            memcpy( items, *(void**)b, (uint)( count << 2 ) );

            RefPtr* old = *(RefPtr**)b;
            if ( old != null )
            {
                FreeRefPtrArray( old );
            }

            *(void**)b = items;
            *(int*)( (byte*)b + 4 ) = capacity;
        }
    }

    public static void DisposeNode( PropertyMap.CNode* b )
    {
        // The node's value is held 12 bytes in.
        ClearNodeValue( (NodeValue*)( (byte*)b + 12 ) );
    }

    public static void DisposePropEntryRef( PropEntryRef* b )
    {
        ReleasePropEntryRef( b );
    }

    public static void ReleasePropEntryRef( PropEntryRef* b )
    {
        byte* entry = *(byte**)b;
        if ( entry != null )
        {
            // The count sits in the 8-byte-aligned word at or below entry - 8: entries at 0x1000
            // and 0x1004 both use the counter at 0xFF8.
            uint* references = (uint*)( (uint)( entry - 8 ) & 0xFFFFFFF8u );
            // The entry is cleared once the add's result minus one is zero; PlacementDelete does
            // nothing, so only the variant inside is released, and the slot is nulled either way.
            if ( WxInterlockedAdd( references, -1 ) - 1u == 0u )
            {
                ClearPropEntry( (CDbPropset.CPsPropEntry*)entry );
                PlacementDelete( entry, null );
            }

            *(byte**)b = null;
        }
    }

    public static void ClearPropEntry( CDbPropset.CPsPropEntry* b )
    {
        ClearVariantValue( (tagVARIANT*)( (byte*)b + 8 ) );
    }

    public static void PlacementDelete( void* memory, void* place )
    {
    }

    public static void* PlacementNew( uint size, void* _P )
    {
        // Returns the given address unchanged and ignores the size.
        return _P;
    }

    public static int IsEqualGUID( _GUID* rguid1, _GUID* rguid2 )
    {
        // Returns 1 when all 16 bytes match and 0 otherwise.
        return memcmp( rguid1, rguid2, 16u ) == 0 ? 1 : 0;
    }

    public static int wmemcmp( ushort* _S1, ushort* _S2, uint _N )
    {
        // Compares exactly _N UTF-16 units without stopping at a zero; the first difference
        // decides the sign, -1 or 1.
        for ( ; _N > 0u; _N--, _S1++, _S2++ )
        {
            if ( *_S1 != *_S2 )
            {
                return *_S1 < *_S2 ? -1 : 1;
            }
        }

        return 0;
    }

    public static uint HashKey( WideStringMap* b, ushort* pwzKey, uint unSeed )
    {
        // The arithmetic wraps modulo 2^32: seed 0 and the key "A" (65) give 2531011 ^ 65 =
        // 2530946.
        uint hash = unSeed;

        for ( ushort* p = pwzKey; *p != 0; p++ )
        {
            // Each character is mixed into its step; an empty key returns the seed.
            hash = hash * 214013u + 2531011u ^ hash << 5 ^ *p;
        }

        return hash;
    }

    public static CWxVariant* AssignVariant( CWxVariant* b, tagVARIANT* rv )
    {
        // The old value is cleared before the new one is copied in.
        ClearVariantValue( (tagVARIANT*)b );
        CopyVariantFrom( (tagVARIANT*)b, rv );
        return b;
    }

    public static WXINTERFACEMAPENTRY* GetValuesetInterfaceMap( CDbValueset* b )
    {
        return ValuesetInterfaceEntries();
    }

    public static WXINTERFACEMAPENTRY* GetPropsetInterfaceMap( CDbPropset* b )
    {
        return PropsetInterfaceEntries();
    }

    public static uint ValuesetCount( CDbValueset* b )
    {
        return *(uint*)( (byte*)b + 16 );
    }

    public static ushort ValuesetType( CDbValueset* b )
    {
        return *(ushort*)( (byte*)b + 4 );
    }

    public static void ClearValueset( CDbValueset* b )
    {
        // The variant vector sits 8 bytes in; after it is emptied, the flag byte 12 bytes into the
        // vector is set to 1, the same flag the VariantList helpers maintain.
        byte* values = (byte*)b + 8;
        ClearVariantVector( (VariantVector*)values );
        *( values + 12 ) = 1;
    }

    public static CDbPropset.CPsPropEntry* ConstructPropEntry( CDbPropset.CPsPropEntry* b )
    {
        // The entry's value is the variant at offset 8, initialised and then set through the
        // no-argument SetVariantValue.
        tagVARIANT* value = (tagVARIANT*)( (byte*)b + 8 );
        InitVariantStorage( value );
        SetVariantValue( value );
        return b;
    }

    public static void DisposeValuesetPtr( ValuesetPtr* b )
    {
        ReleaseValuesetPtrCore( (ValuesetPtrCore*)b );
    }

    public static uint PropsetCount( CDbPropset* b )
    {
        // The count is the 32-bit field at 76 minus the one at 80: 7 and 2 give 5.
        return (uint)( *(int*)( (byte*)b + 76 ) - *(int*)( (byte*)b + 80 ) );
    }

    public static void DisposePropsetPtr( PropsetPtr* b )
    {
        ReleasePropsetPtrCore( (PropsetPtrCore*)b );
    }

    public static SharedString* AssignSharedString( SharedString* b, SharedString* str )
    {
        return SetSharedString( b, str );
    }

    public static int SharedStringLength( SharedString* b )
    {
        void* data = *(void**)b;
        if ( data != null )
        {
            // The byte length halved gives UTF-16 units, so 10 bytes give 5; an empty slot gives
            // 0.
            return (int)( (uint)SharedByteLength( data ) >> 1 );
        }

        return 0;
    }

    public static int CompareSharedStrings( SharedString* s1, SharedString* s2 )
    {
        ushort* left = *(ushort**)s1;
        ushort* right = *(ushort**)s2;

        // The same pointer, including two nulls, compares equal; a null sorts before any string.
        if ( left == right )
        {
            return 0;
        }

        if ( left == null )
        {
            return -1;
        }

        if ( right == null )
        {
            return 1;
        }

        // The first string's length bounds the unit compare, and on a tie the length difference
        // decides: "ab" against "abc" gives 2 - 3 = -1.
        int result = wmemcmp( left, right, (uint)SharedStringLength( s1 ) );
        if ( result != 0 )
        {
            return result;
        }

        return SharedStringLength( s1 ) - SharedStringLength( s2 );
    }

    public static void DisposeVariantList( VariantList* b )
    {
        FreeVariantVector( (VariantVector*)b );
    }

    public static CWxVariant* InsertVariants( VariantList* b, CWxVariant* rValue )
    {
        *( (byte*)b + 12 ) = 0;
        // Appending clears the flag byte at offset 12; the new variant goes after the last of
        // count items at 16 bytes each.
        CWxVariant* end = (CWxVariant*)( *(byte**)b + *(int*)( (byte*)b + 8 ) * 16 );
        return InsertVariantCopies( (VariantVector*)b, end, rValue, 1 );
    }

    public static CWxVariant* RemoveVariant( VariantList* b, CWxVariant* it )
    {
        it = RemoveVariantRange( (VariantVector*)b, it, (CWxVariant*)( (byte*)it + 16 ) );

        // The flag is set again only if it had been cleared and the list is now empty.
        if ( *( (byte*)b + 12 ) == 0 && *(int*)( (byte*)b + 8 ) == 0 )
        {
            *( (byte*)b + 12 ) = 1;
        }

        return it;
    }

    public static void DisposePropertyMapHolder( PropertyMapHolder* b )
    {
        DestroyPropertyMap( (PropertyMap*)b );
    }

    public static void DisposeValuesetEntry( ValuesetEntry* b )
    {
        DestroyValuesetEntry( b );
    }

    public static ValuesetPtr* ConstructValuesetPtr( ValuesetPtr* b )
    {
        *(void**)b = null;
        return b;
    }

    public static void DisposeValuesetPtrCore( ValuesetPtrCore* b )
    {
        ReleaseValuesetPtrCore( b );
    }

    public static Odb.IValueset** ResetValuesetPtr( ValuesetPtrCore* b )
    {
        ReleaseValuesetPtrCore( b );
        return (Odb.IValueset**)b;
    }

    public static Odb.IPropset* GetPropset( PropsetPtr* b )
    {
        return *(Odb.IPropset**)b;
    }

    public static void DisposePropsetPtrCore( PropsetPtrCore* b )
    {
        ReleasePropsetPtrCore( b );
    }

    public static SharedString* SetSharedString( SharedString* b, SharedString* str )
    {
        // The new string is taken before the old one is released, so assigning a string to itself
        // keeps it.
        void* data = *(void**)str;
        if ( data != null )
        {
            SharedAddRef( data );
        }

        ReleaseSharedString( b );
        *(void**)b = data;

        return b;
    }

    public static VariantList* AssignVariantList( VariantList* b, VariantList* rVector )
    {
        // The target is emptied before copying, so a list assigned to itself is left as it is:
        // its copy would read freed storage.
        if ( b == rVector )
        {
            return b;
        }
        ClearVariantVector( (VariantVector*)b );
        *( (byte*)b + 12 ) = 1;

        // The source range covers all of rVector's variants, and the end pointer is taken after
        // clearing, so insertion starts at the emptied target's beginning.
        byte* source = *(byte**)rVector;
        CWxVariant* end = (CWxVariant*)( *(byte**)b + *(int*)( (byte*)b + 8 ) * 16 );
        InsertVariants( b, end, (CWxVariant*)source, (CWxVariant*)( source + *(int*)( (byte*)rVector + 8 ) * 16 ) );

        *( (byte*)b + 12 ) = 0;
        return b;
    }

    public static void DisposeVariantVector( VariantVector* b )
    {
        FreeVariantVector( b );
    }

    public static void ClearVariantVector( VariantVector* b )
    {
        // Like ClearRefPtrVector: frees the items, then zeroes the pointer, capacity and count.
        FreeVariantVector( b );
        *(int*)b = 0;
        *(int*)( (byte*)b + 4 ) = 0;
        *(int*)( (byte*)b + 8 ) = 0;
    }

    public static void AddRefPropEntry( PropEntryRef* b )
    {
        byte* entry = *(byte**)b;
        if ( entry != null )
        {
            // Uses the same aligned counter below the entry as ReleasePropEntryRef.
            WxInterlockedAdd( (uint*)( (uint)( entry - 8 ) & 0xFFFFFFF8u ), 1 );
        }
    }

    public static void FreeEntryVector( EntryVector* b )
    {
        void* items = *(void**)b;
        if ( items != null )
        {
            // Releases the count entries before freeing their block.
            DestroyEntries( items, *(int*)( (byte*)b + 8 ) );
            FreeEntryArray( *(void**)b );
            *(void**)b = null;
        }
    }

    public static void FreeVariantVector( VariantVector* b )
    {
        CWxVariant* items = *(CWxVariant**)b;
        if ( items != null )
        {
            // Destroys the count variants and frees the block; capacity and count are left for
            // ClearVariantVector to reset.
            DestroyVariants( items, *(int*)( (byte*)b + 8 ) );
            FreeVariantArray( *(CWxVariant**)b );
            *(void**)b = null;
        }
    }

    // Insert nRepeat copies of rValue before it and return the first inserted variant.
    public static CWxVariant* InsertVariantCopies( VariantVector* b, CWxVariant* it, CWxVariant* rValue, int nRepeat )
    {
        // Works like InsertRefPtrs with 16-byte variants: index 1 in a vector of 3 with nRepeat 2
        // moves 2 variants (32 bytes) up and leaves count 5.
        int index = (int)( ( (byte*)it - *(byte**)b ) >> 4 );
        ReserveVariantVector( b, nRepeat + *(int*)( (byte*)b + 8 ) );

        int count = *(int*)( (byte*)b + 8 );
        byte* position = *(byte**)b + index * 16;
        memmove( position + nRepeat * 16, position, (uint)( ( count - index ) * 16 ) );
        ConstructVariants( (CWxVariant*)position, rValue, nRepeat );
        *(int*)( (byte*)b + 8 ) = count + nRepeat;

        return (CWxVariant*)( *(byte**)b + index * 16 );
    }

    // Remove the variants from first up to last and return the variant that follows them.
    public static CWxVariant* RemoveVariantRange( VariantVector* b, CWxVariant* first, CWxVariant* last )
    {
        int removed = (int)( ( (byte*)last - (byte*)first ) >> 4 );
        int index = (int)( ( (byte*)first - *(byte**)b ) >> 4 );
        // As with the reference vector, the request is at most the count, so no reallocation moves
        // first or last.
        ReserveVariantVector( b, *(int*)( (byte*)b + 8 ) - removed );

        int count = *(int*)( (byte*)b + 8 );
        byte* position = *(byte**)b + index * 16;
        // The removed variants are destroyed before the tail slides down over them.
        DestroyVariants( (CWxVariant*)position, removed );
        memmove( position, position + removed * 16, (uint)( ( count - index - removed ) * 16 ) );
        *(int*)( (byte*)b + 8 ) = count - removed;

        return (CWxVariant*)( *(byte**)b + index * 16 );
    }
}
