/// <summary>
/// One slot of PalmDatabaseConnection's record array, holding an unmanaged CRawRecordInfo pointer.
/// </summary>
internal struct RECORDINFO {
    public unsafe CRawRecordInfo* pInfo;
}
