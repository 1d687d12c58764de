/*
 * Stand-in for the Palm Sync Manager API (Sync*), with the handheld behind it, and the HotSync log
 * (LogAddEntry), which the Palm conduit (Garviria.PalmConduit) calls during a HotSync. Built with gcc as
 * libSync20.so, the name Mono's P/Invoke binds for Sync20.dll; HSLog20.dll is mapped onto it in the
 * conduit's .dll.config. Only the entry points that the conduit calls are here.
 *
 * The handheld is a folder: the path in PALM_HANDHELD, or ~/.palmhandheld. It holds one file per
 * database, <name>.db, a file named user (the handheld's user, read by the stand-in manager) and
 * hotsync.log. A file named cancel in the folder is the user pressing Cancel on the handheld; a file
 * named unplugged is the handheld taken from its cradle: calls fail with the Sync Manager's codes
 * from then on.
 * A database file is text, one fact a line, fields split by tabs (binary data in hex):
 *   name <name>  creator <4 chars>  type <4 chars>  version <n>  flags <n>  modnum <n>
 *   created <unix time>  modified <unix time>  backup <unix time>  nextid <n>  appinfo <hex>
 *   record <id> <attributes> <category> <hex>
 * An open database is read into memory and written back when it is closed after a change.
 * Results are those of the Sync Manager: 0 on success, a SYNCERR_* code otherwise.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

#define SYNCERR_NONE                0
#define SYNCERR_NOT_FOUND           0x4003
#define SYNCERR_FILE_NOT_OPEN       0x4004
#define SYNCERR_RECORD_DELETED      0x4007
#define SYNCERR_READ_ONLY           0x4009
#define SYNCERR_FILE_ALREADY_EXIST  0x400B
#define SYNCERR_BAD_ARG             0x4017
#define SYNCERR_LOCAL_BUFF_TOO_SMALL 0x4012
#define SYNCERR_TOO_MANY_OPEN_FILES 0x10004403
#define SYNCERR_REMOTE_CANCEL_SYNC  0x10004405
#define SYNCERR_LOST_CONNECTION     0x10006410

/* Open modes of SyncOpenDB. */
#define eDbWrite 0x40

/* Record attributes, as the conduit reads them. */
#define ATTR_DELETED 0x80
#define ATTR_DIRTY   0x40
#define ATTR_ARCHIVE 0x08

#define NAME 32
#define MAX_RECORDS 4096

typedef struct {
	unsigned char m_FileHandle;
	unsigned int m_RecId;
	unsigned short m_RecIndex;
	unsigned char m_Attribs;
	short m_CatId;
	int m_ConduitId;
	unsigned int m_RecSize;
	unsigned int m_TotalBytes;
	unsigned char *m_pBytes;
	unsigned int m_dwReserved;
} CRawRecordInfo;

typedef struct {
	unsigned int m_TotalBytes;
	unsigned int m_BytesRead;
	unsigned char *m_pBytes;
} CDbGenInfo;

typedef struct {
	unsigned char m_FileHandle;
	unsigned int m_Creator;
	unsigned int m_Type;
	int m_Flags;
	unsigned char m_CardNo;
	unsigned short m_Version;
	char m_Name[NAME];
} CDbCreateDB;

typedef struct {
	unsigned char bOpenDbHandle;
	unsigned int dwReserved;
} SyncReadOpenDbInfoParams;

typedef struct {
	unsigned int dwCreator;
	unsigned int dwType;
	unsigned short wVersion;
	unsigned short wDbFlags;
	unsigned int dwModNumber;
	long long createDate;
	long long modifyDate;
	long long backupDate;
	unsigned int dwNumRecords;
	char szName[NAME];
} SyncDatabaseInfoType;

typedef struct {
	unsigned int id;
	unsigned char attribs;
	short category;
	unsigned int size;
	unsigned char *data;
} Record;

/* The one database open at a time, as on the handheld. */
static struct {
	int open, writable, changed;
	char name[NAME];
	unsigned int creator, type, nextid;
	int version, flags, modnum;
	long long created, modified, backup;
	unsigned char *appinfo;
	unsigned int appinfo_size;
	Record records[MAX_RECORDS];
	int count;
} db;

static int registered;

static const char *folder(void)
{
	static char path[1024];
	const char *env = getenv("PALM_HANDHELD");
	if (env && *env)
		return env;
	snprintf(path, sizeof path, "%s/.palmhandheld", getenv("HOME") ? getenv("HOME") : ".");
	return path;
}

static int exists(const char *leaf)
{
	char path[1200];
	snprintf(path, sizeof path, "%s/%s", folder(), leaf);
	return access(path, F_OK) == 0;
}

/* A handheld taken from its cradle answers nothing; Cancel stops the rest of the HotSync. */
static int connection(void)
{
	if (exists("unplugged"))
		return SYNCERR_LOST_CONNECTION;
	return SYNCERR_NONE;
}

static void db_path(const char *name, char *path, size_t size)
{
	char leaf[NAME];
	int i;
	snprintf(leaf, sizeof leaf, "%s", name);
	for (i = 0; leaf[i]; ++i)
		if (leaf[i] == '/' || leaf[i] == '\\')
			leaf[i] = '_';
	snprintf(path, size, "%s/%s.db", folder(), leaf);
}

static unsigned int four(const char *s)
{
	unsigned char b[4] = { 0, 0, 0, 0 };
	memcpy(b, s, strlen(s) < 4 ? strlen(s) : 4);
	return ((unsigned int)b[0] << 24) | (b[1] << 16) | (b[2] << 8) | b[3];
}

static void four_text(unsigned int v, char *s)
{
	s[0] = (char)(v >> 24); s[1] = (char)(v >> 16); s[2] = (char)(v >> 8); s[3] = (char)v; s[4] = 0;
}

static unsigned char *from_hex(const char *hex, unsigned int *size)
{
	size_t n = strlen(hex) / 2, i;
	unsigned char *bytes = malloc(n ? n : 1);
	for (i = 0; i < n; ++i) {
		unsigned int b;
		sscanf(hex + 2 * i, "%2x", &b);
		bytes[i] = (unsigned char)b;
	}
	*size = (unsigned int)n;
	return bytes;
}

static void write_hex(FILE *f, const unsigned char *bytes, unsigned int size)
{
	for (unsigned int i = 0; i < size; ++i)
		fprintf(f, "%02x", bytes[i]);
}

static void clear(void)
{
	for (int i = 0; i < db.count; ++i)
		free(db.records[i].data);
	free(db.appinfo);
	memset(&db, 0, sizeof db);
}

static int load(const char *name)
{
	char path[1200], *line = NULL, *f[5];
	size_t cap = 0;
	FILE *file;
	db_path(name, path, sizeof path);
	file = fopen(path, "r");
	if (!file)
		return SYNCERR_NOT_FOUND;
	clear();
	snprintf(db.name, NAME, "%s", name);
	db.nextid = 1;
	while (getline(&line, &cap, file) > 0) {
		int n = 0;
		char *p = line;
		line[strcspn(line, "\r\n")] = 0;
		while (n < 5) {
			f[n++] = p;
			p = strchr(p, '\t');
			if (!p)
				break;
			*p++ = 0;
		}
		if (n < 2)
			continue;
		if (!strcmp(f[0], "name")) snprintf(db.name, NAME, "%s", f[1]);
		else if (!strcmp(f[0], "creator")) db.creator = four(f[1]);
		else if (!strcmp(f[0], "type")) db.type = four(f[1]);
		else if (!strcmp(f[0], "version")) db.version = atoi(f[1]);
		else if (!strcmp(f[0], "flags")) db.flags = atoi(f[1]);
		else if (!strcmp(f[0], "modnum")) db.modnum = atoi(f[1]);
		else if (!strcmp(f[0], "created")) db.created = atoll(f[1]);
		else if (!strcmp(f[0], "modified")) db.modified = atoll(f[1]);
		else if (!strcmp(f[0], "backup")) db.backup = atoll(f[1]);
		else if (!strcmp(f[0], "nextid")) db.nextid = (unsigned int)strtoul(f[1], NULL, 10);
		else if (!strcmp(f[0], "appinfo")) db.appinfo = from_hex(f[1], &db.appinfo_size);
		else if (!strcmp(f[0], "record") && n == 5 && db.count < MAX_RECORDS) {
			Record *r = &db.records[db.count++];
			r->id = (unsigned int)strtoul(f[1], NULL, 10);
			r->attribs = (unsigned char)atoi(f[2]);
			r->category = (short)atoi(f[3]);
			r->data = from_hex(f[4], &r->size);
			if (r->id >= db.nextid)
				db.nextid = r->id + 1;
		}
	}
	free(line);
	fclose(file);
	return SYNCERR_NONE;
}

static void save(void)
{
	char path[1200], creator[5], type[5];
	FILE *file;
	db_path(db.name, path, sizeof path);
	file = fopen(path, "w");
	if (!file)
		return;
	four_text(db.creator, creator);
	four_text(db.type, type);
	fprintf(file, "name\t%s\ncreator\t%s\ntype\t%s\nversion\t%d\nflags\t%d\nmodnum\t%d\ncreated\t%lld\nmodified\t%lld\nbackup\t%lld\nnextid\t%u\n",
		db.name, creator, type, db.version, db.flags, db.modnum, db.created, db.modified, db.backup, db.nextid);
	if (db.appinfo_size) {
		fputs("appinfo\t", file);
		write_hex(file, db.appinfo, db.appinfo_size);
		fputc('\n', file);
	}
	for (int i = 0; i < db.count; ++i) {
		fprintf(file, "record\t%u\t%d\t%d\t", db.records[i].id, db.records[i].attribs, db.records[i].category);
		write_hex(file, db.records[i].data, db.records[i].size);
		fputc('\n', file);
	}
	fclose(file);
}

static int check_open(unsigned char handle)
{
	int result = connection();
	if (result)
		return result;
	if (!db.open || handle != 1)
		return SYNCERR_FILE_NOT_OPEN;
	return SYNCERR_NONE;
}

static void changed(void)
{
	db.changed = 1;
	++db.modnum;
	db.modified = (long long)time(NULL);
}

/* ---- Conduit registration and the HotSync log ---- */

int SyncRegisterConduit(unsigned int *handle)
{
	int result = connection();
	if (result)
		return result;
	*handle = (unsigned int)++registered;
	return SYNCERR_NONE;
}

int SyncUnRegisterConduit(unsigned int handle)
{
	(void)handle;
	if (registered > 0)
		--registered;
	return SYNCERR_NONE;
}

/* Lets the handheld's user act; a press of Cancel there ends the HotSync. */
int SyncYieldCycles(unsigned short cycles)
{
	int result = connection();
	(void)cycles;
	if (result)
		return result;
	return exists("cancel") ? SYNCERR_REMOTE_CANCEL_SYNC : SYNCERR_NONE;
}

/* type: 0 text, 1 warning, 2 error; the date is written when asked. */
int LogAddEntry(const char *text, int type, int timestamp)
{
	char path[1200];
	FILE *file;
	snprintf(path, sizeof path, "%s/hotsync.log", folder());
	file = fopen(path, "a");
	if (!file)
		return -1;
	if (timestamp) {
		char when[64];
		time_t now = time(NULL);
		strftime(when, sizeof when, "%Y-%m-%d %H:%M:%S ", localtime(&now));
		fputs(when, file);
	}
	fprintf(file, "%s%s\n", type == 2 ? "Error: " : type == 1 ? "Warning: " : "", text ? text : "");
	fclose(file);
	return 0;
}

/* ---- Databases ---- */

int SyncOpenDB(const char *name, int card, unsigned char *handle, unsigned char mode)
{
	int result = connection();
	(void)card;
	if (result)
		return result;
	if (db.open)
		return SYNCERR_TOO_MANY_OPEN_FILES;
	if ((result = load(name)) != SYNCERR_NONE)
		return result;
	db.open = 1;
	db.writable = (mode & eDbWrite) != 0;
	*handle = 1;
	return SYNCERR_NONE;
}

int SyncCreateDB(CDbCreateDB *create)
{
	char path[1200];
	int result = connection();
	if (result)
		return result;
	if (db.open)
		return SYNCERR_TOO_MANY_OPEN_FILES;
	if (!create->m_Name[0])
		return SYNCERR_BAD_ARG;
	db_path(create->m_Name, path, sizeof path);
	if (access(path, F_OK) == 0)
		return SYNCERR_FILE_ALREADY_EXIST;
	clear();
	snprintf(db.name, NAME, "%s", create->m_Name);
	db.creator = create->m_Creator;
	db.type = create->m_Type;
	db.flags = create->m_Flags;
	db.version = create->m_Version;
	db.created = db.modified = (long long)time(NULL);
	db.nextid = 1;
	db.open = db.writable = db.changed = 1;
	save();
	create->m_FileHandle = 1;
	return SYNCERR_NONE;
}

int SyncCloseDBEx(unsigned char handle, unsigned char flags)
{
	(void)flags;
	if (!db.open || handle != 1)
		return SYNCERR_FILE_NOT_OPEN;
	if (db.changed && !connection())
		save();
	clear();
	return connection();
}

int SyncGetDBRecordCount(unsigned char handle, unsigned short *count)
{
	int result = check_open(handle);
	if (result)
		return result;
	*count = (unsigned short)db.count;
	return SYNCERR_NONE;
}

int SyncReadOpenDbInfo(SyncReadOpenDbInfoParams *params, SyncDatabaseInfoType *info)
{
	int result = check_open(params->bOpenDbHandle);
	if (result)
		return result;
	memset(info, 0, sizeof *info);
	info->dwCreator = db.creator;
	info->dwType = db.type;
	info->wVersion = (unsigned short)db.version;
	info->wDbFlags = (unsigned short)db.flags;
	info->dwModNumber = (unsigned int)db.modnum;
	info->createDate = db.created;
	info->modifyDate = db.modified;
	info->backupDate = db.backup;
	info->dwNumRecords = (unsigned int)db.count;
	snprintf(info->szName, NAME, "%s", db.name);
	return SYNCERR_NONE;
}

/* Copies a record out; the caller's buffer takes m_TotalBytes, and m_RecSize tells the size. */
static int read_record(Record *r, CRawRecordInfo *info, int index)
{
	info->m_RecId = r->id;
	info->m_RecIndex = (unsigned short)index;
	info->m_Attribs = r->attribs;
	info->m_CatId = r->category;
	info->m_RecSize = r->size;
	if (r->size > info->m_TotalBytes || (r->size && !info->m_pBytes))
		return SYNCERR_LOCAL_BUFF_TOO_SMALL;
	if (r->size)
		memcpy(info->m_pBytes, r->data, r->size);
	return SYNCERR_NONE;
}

int SyncReadRecordByIndex(CRawRecordInfo *info)
{
	int result = check_open(info->m_FileHandle);
	if (result)
		return result;
	if (info->m_RecIndex >= db.count)
		return SYNCERR_NOT_FOUND;
	return read_record(&db.records[info->m_RecIndex], info, info->m_RecIndex);
}

static int find(unsigned int id)
{
	for (int i = 0; i < db.count; ++i)
		if (db.records[i].id == id)
			return i;
	return -1;
}

/* A record id of 0 adds a record and gives back its new id. */
int SyncWriteRec(CRawRecordInfo *info)
{
	int result = check_open(info->m_FileHandle), i;
	Record *r;
	if (result)
		return result;
	if (!db.writable)
		return SYNCERR_READ_ONLY;
	i = info->m_RecId ? find(info->m_RecId) : -1;
	if (i < 0) {
		if (info->m_RecId && info->m_RecId >= db.nextid)
			db.nextid = info->m_RecId + 1;
		if (db.count >= MAX_RECORDS)
			return SYNCERR_BAD_ARG;
		r = &db.records[db.count++];
		memset(r, 0, sizeof *r);
		r->id = info->m_RecId ? info->m_RecId : db.nextid++;
	} else
		r = &db.records[i];
	free(r->data);
	r->data = malloc(info->m_RecSize ? info->m_RecSize : 1);
	if (info->m_RecSize)
		memcpy(r->data, info->m_pBytes, info->m_RecSize);
	r->size = info->m_RecSize;
	r->attribs = info->m_Attribs;
	r->category = info->m_CatId;
	info->m_RecId = r->id;
	changed();
	return SYNCERR_NONE;
}

int SyncDeleteRec(CRawRecordInfo *info)
{
	int result = check_open(info->m_FileHandle), i;
	if (result)
		return result;
	if (!db.writable)
		return SYNCERR_READ_ONLY;
	i = find(info->m_RecId);
	if (i < 0)
		return SYNCERR_NOT_FOUND;
	free(db.records[i].data);
	memmove(&db.records[i], &db.records[i + 1], (size_t)(db.count - i - 1) * sizeof(Record));
	--db.count;
	changed();
	return SYNCERR_NONE;
}

int SyncResetSyncFlags(unsigned char handle)
{
	int result = check_open(handle);
	if (result)
		return result;
	if (!db.writable)
		return SYNCERR_READ_ONLY;
	for (int i = 0; i < db.count; ++i)
		db.records[i].attribs &= (unsigned char)~ATTR_DIRTY;
	db.backup = (long long)time(NULL);
	db.changed = 1;
	return SYNCERR_NONE;
}

int SyncPurgeDeletedRecs(unsigned char handle)
{
	int result = check_open(handle), kept = 0;
	if (result)
		return result;
	if (!db.writable)
		return SYNCERR_READ_ONLY;
	for (int i = 0; i < db.count; ++i) {
		if (db.records[i].attribs & (ATTR_DELETED | ATTR_ARCHIVE))
			free(db.records[i].data);
		else
			db.records[kept++] = db.records[i];
	}
	if (kept != db.count) {
		db.count = kept;
		changed();
	}
	return SYNCERR_NONE;
}

int SyncReadDBAppInfoBlock(unsigned char handle, CDbGenInfo *info)
{
	int result = check_open(handle);
	if (result)
		return result;
	info->m_BytesRead = db.appinfo_size;
	if (!db.appinfo_size)
		return SYNCERR_NOT_FOUND;
	if (db.appinfo_size > info->m_TotalBytes || !info->m_pBytes)
		return SYNCERR_LOCAL_BUFF_TOO_SMALL;
	memcpy(info->m_pBytes, db.appinfo, db.appinfo_size);
	return SYNCERR_NONE;
}

int SyncWriteDBAppInfoBlock(unsigned char handle, CDbGenInfo *info)
{
	int result = check_open(handle);
	if (result)
		return result;
	if (!db.writable)
		return SYNCERR_READ_ONLY;
	free(db.appinfo);
	db.appinfo = malloc(info->m_TotalBytes ? info->m_TotalBytes : 1);
	if (info->m_TotalBytes)
		memcpy(db.appinfo, info->m_pBytes, info->m_TotalBytes);
	db.appinfo_size = info->m_TotalBytes;
	changed();
	return SYNCERR_NONE;
}
