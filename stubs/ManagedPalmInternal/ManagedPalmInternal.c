/*
 * Stand-in for the Palm desktop's user manager (Um*), conduit manager (Cm*), HotSync manager (Hs*,
 * Jm*) and install tool (Plt*) libraries, which Garviria.Palm imports from ManagedPalmInternal.dll.
 * Built with gcc as a shared library that Mono's P/Invoke binds for that name. Only the entry points
 * that the managed classes call are here.
 *
 * The desktop's state (Palm users and their settings, sync preferences and install queues, the
 * conduits of the desktop account and the system-wide ones, the manager's running and syncing state,
 * the library version and whether the account is an administrator) lives in a text file: the path
 * in PALM_DESKTOP_STATE, or ~/.palmdesktop.state. Every call reads the file, and a call that changes
 * the state writes it back, under a lock on <file>.lock, so several processes share one desktop.
 * One line per fact, fields split by tabs (\t, \n and \\ escaped in text):
 *   version <n>          admin <0|1>          running <0|1>        syncing <0|1>        refreshes <n>
 *   user <id> <name>
 *   string <user id> <section> <key> <value>
 *   perm <user id> <creator> <action>        temp <user id> <creator> <action>
 *   conduit|system <creator> <type> <priority> <dll name> <title> <directory> <file> <remote db>
 *   install <user name> <file path>
 *
 * Results are those of the libraries: zero or more on success, a negative error code otherwise.
 */
#include <errno.h>
#include <fcntl.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/file.h>
#include <unistd.h>

#define ERR_UM_INDEX_OUT_OF_RANGE   -501
#define ERR_UM_BUFFER_TOO_SMALL     -502
#define ERR_UM_USER_NOT_FOUND       -505
#define ERR_UM_NOT_FOUND            -506
#define ERR_NO_CONDUIT              -1001
#define ERR_CM_BUFFER_TOO_SMALL     -1002
#define ERR_CREATORID_ALREADY_IN_USE -1004
#define ERR_INVALID_CREATOR_ID      -1006
#define ERR_NOT_SUPPORTED           -1010
#define ERR_NOT_ADMIN               -1011
#define ERR_HS_INVALID_ACTION       -2001
#define ERR_PLT_FILE_NOT_FOUND      -3001
#define ERR_PLT_NOT_QUEUED          -3002
#define ERR_STATE_FILE              -9001

#define TEXT 256
#define LONGTEXT 4096
#define MAX_USERS 64
#define MAX_STRINGS 1024
#define MAX_PREFS 1024
#define MAX_CONDUITS 128
#define MAX_INSTALLS 256

/* The conduit record that CmGetConduitByCreator hands back in a global handle and that
   CmGetSystemConduitByCreator fills in (CmConduitType / CmConduitType2 in Module). */
typedef struct {
	unsigned int creator;
	int type;
	int priority;
	char name[TEXT];
	char title[TEXT];
	char directory[TEXT];
	char file[TEXT];
	char remote[TEXT];
} CmConduitType;

typedef struct { unsigned int id; char name[TEXT]; } User;
typedef struct { unsigned int user; char section[TEXT]; char key[TEXT]; char value[LONGTEXT]; } Setting;
typedef struct { unsigned int user; unsigned int creator; int action; int temporary; } Preference;
typedef struct { int system; CmConduitType info; } Conduit;
typedef struct { char user[TEXT]; char path[LONGTEXT]; } Install;

static struct {
	int version, admin, running, syncing, refreshes;
	int nusers, nstrings, nprefs, nconduits, ninstalls;
	User users[MAX_USERS];
	Setting strings[MAX_STRINGS];
	Preference prefs[MAX_PREFS];
	Conduit conduits[MAX_CONDUITS];
	Install installs[MAX_INSTALLS];
} st;

static int lockfd = -1;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static const char *state_path(void)
{
	static char path[LONGTEXT];
	const char *env = getenv("PALM_DESKTOP_STATE");
	if (env && *env)
		return env;
	snprintf(path, sizeof path, "%s/.palmdesktop.state", getenv("HOME") ? getenv("HOME") : ".");
	return path;
}

static void copy(char *to, const char *from, size_t size)
{
	snprintf(to, size, "%s", from ? from : "");
}

/* Text fields: undo the escapes of write_text in place. */
static void unescape(char *s)
{
	char *r = s, *w = s;
	while (*r) {
		if (*r == '\\' && r[1]) {
			++r;
			*w++ = *r == 't' ? '\t' : *r == 'n' ? '\n' : *r;
			++r;
		} else
			*w++ = *r++;
	}
	*w = 0;
}

static void write_text(FILE *f, const char *s)
{
	fputc('\t', f);
	for (; *s; ++s) {
		if (*s == '\t') fputs("\\t", f);
		else if (*s == '\n') fputs("\\n", f);
		else if (*s == '\\') fputs("\\\\", f);
		else fputc(*s, f);
	}
}

static unsigned int creator_of(const char *s)
{
	return ((unsigned char)s[0] << 24) | ((unsigned char)s[1] << 16) | ((unsigned char)s[2] << 8) | (unsigned char)s[3];
}

static void creator_text(unsigned int creator, char *s)
{
	s[0] = (char)(creator >> 24); s[1] = (char)(creator >> 16); s[2] = (char)(creator >> 8); s[3] = (char)creator; s[4] = 0;
}

static int valid_creator(const char *s)
{
	int i;
	if (!s || strlen(s) != 4)
		return 0;
	for (i = 0; i < 4; ++i)
		if ((unsigned char)s[i] < 0x20 || (unsigned char)s[i] > 0x7e)
			return 0;
	return 1;
}

/* Splits a line at tabs into at most max fields, unescaping each. */
static int split(char *line, char **fields, int max)
{
	int n = 0;
	char *p = line;
	line[strcspn(line, "\r\n")] = 0;
	while (n < max) {
		fields[n++] = p;
		p = strchr(p, '\t');
		if (!p)
			break;
		*p++ = 0;
	}
	for (int i = 0; i < n; ++i)
		unescape(fields[i]);
	return n;
}

static void load(void)
{
	static char line[LONGTEXT * 2];
	char *f[10];
	FILE *file;
	memset(&st, 0, sizeof st);
	st.version = 3;
	st.admin = 1;
	file = fopen(state_path(), "r");
	if (!file)
		return;
	while (fgets(line, sizeof line, file)) {
		int n = split(line, f, 10);
		if (n == 2 && !strcmp(f[0], "version")) st.version = atoi(f[1]);
		else if (n == 2 && !strcmp(f[0], "admin")) st.admin = atoi(f[1]);
		else if (n == 2 && !strcmp(f[0], "running")) st.running = atoi(f[1]);
		else if (n == 2 && !strcmp(f[0], "syncing")) st.syncing = atoi(f[1]);
		else if (n == 2 && !strcmp(f[0], "refreshes")) st.refreshes = atoi(f[1]);
		else if (n == 3 && !strcmp(f[0], "user") && st.nusers < MAX_USERS) {
			User *u = &st.users[st.nusers++];
			u->id = (unsigned int)strtoul(f[1], NULL, 10);
			copy(u->name, f[2], sizeof u->name);
		} else if (n == 5 && !strcmp(f[0], "string") && st.nstrings < MAX_STRINGS) {
			Setting *s = &st.strings[st.nstrings++];
			s->user = (unsigned int)strtoul(f[1], NULL, 10);
			copy(s->section, f[2], sizeof s->section);
			copy(s->key, f[3], sizeof s->key);
			copy(s->value, f[4], sizeof s->value);
		} else if (n == 4 && (!strcmp(f[0], "perm") || !strcmp(f[0], "temp")) && valid_creator(f[2]) && st.nprefs < MAX_PREFS) {
			Preference *p = &st.prefs[st.nprefs++];
			p->user = (unsigned int)strtoul(f[1], NULL, 10);
			p->creator = creator_of(f[2]);
			p->action = atoi(f[3]);
			p->temporary = !strcmp(f[0], "temp");
		} else if (n == 9 && (!strcmp(f[0], "conduit") || !strcmp(f[0], "system")) && valid_creator(f[1]) && st.nconduits < MAX_CONDUITS) {
			Conduit *c = &st.conduits[st.nconduits++];
			c->system = !strcmp(f[0], "system");
			c->info.creator = creator_of(f[1]);
			c->info.type = atoi(f[2]);
			c->info.priority = atoi(f[3]);
			copy(c->info.name, f[4], TEXT);
			copy(c->info.title, f[5], TEXT);
			copy(c->info.directory, f[6], TEXT);
			copy(c->info.file, f[7], TEXT);
			copy(c->info.remote, f[8], TEXT);
		} else if (n == 3 && !strcmp(f[0], "install") && st.ninstalls < MAX_INSTALLS) {
			Install *i = &st.installs[st.ninstalls++];
			copy(i->user, f[1], sizeof i->user);
			copy(i->path, f[2], sizeof i->path);
		}
	}
	fclose(file);
}

static int save(void)
{
	char temp[LONGTEXT + 8], creator[5];
	FILE *file;
	int i;
	snprintf(temp, sizeof temp, "%s.new", state_path());
	file = fopen(temp, "w");
	if (!file)
		return ERR_STATE_FILE;
	fprintf(file, "version\t%d\nadmin\t%d\nrunning\t%d\nsyncing\t%d\nrefreshes\t%d\n",
		st.version, st.admin, st.running, st.syncing, st.refreshes);
	for (i = 0; i < st.nusers; ++i) {
		fprintf(file, "user\t%u", st.users[i].id);
		write_text(file, st.users[i].name);
		fputc('\n', file);
	}
	for (i = 0; i < st.nstrings; ++i) {
		fprintf(file, "string\t%u", st.strings[i].user);
		write_text(file, st.strings[i].section);
		write_text(file, st.strings[i].key);
		write_text(file, st.strings[i].value);
		fputc('\n', file);
	}
	for (i = 0; i < st.nprefs; ++i) {
		creator_text(st.prefs[i].creator, creator);
		fprintf(file, "%s\t%u", st.prefs[i].temporary ? "temp" : "perm", st.prefs[i].user);
		write_text(file, creator);
		fprintf(file, "\t%d\n", st.prefs[i].action);
	}
	for (i = 0; i < st.nconduits; ++i) {
		CmConduitType *c = &st.conduits[i].info;
		creator_text(c->creator, creator);
		fputs(st.conduits[i].system ? "system" : "conduit", file);
		write_text(file, creator);
		fprintf(file, "\t%d\t%d", c->type, c->priority);
		write_text(file, c->name);
		write_text(file, c->title);
		write_text(file, c->directory);
		write_text(file, c->file);
		write_text(file, c->remote);
		fputc('\n', file);
	}
	for (i = 0; i < st.ninstalls; ++i) {
		fputs("install", file);
		write_text(file, st.installs[i].user);
		write_text(file, st.installs[i].path);
		fputc('\n', file);
	}
	if (fclose(file) != 0 || rename(temp, state_path()) != 0)
		return ERR_STATE_FILE;
	return 0;
}

/* Every entry point runs between begin() and end(), one thread and one process at a time; end()
   writes the state back when asked. */
static void begin(void)
{
	char path[LONGTEXT + 8];
	pthread_mutex_lock(&lock);
	snprintf(path, sizeof path, "%s.lock", state_path());
	lockfd = open(path, O_RDWR | O_CREAT, 0666);
	if (lockfd >= 0)
		flock(lockfd, LOCK_EX);
	load();
}

static int end(int result, int changed)
{
	if (changed && result >= 0) {
		int saved = save();
		if (saved < 0)
			result = saved;
	}
	if (lockfd >= 0) {
		flock(lockfd, LOCK_UN);
		close(lockfd);
		lockfd = -1;
	}
	pthread_mutex_unlock(&lock);
	return result;
}

static User *find_user(unsigned int id)
{
	for (int i = 0; i < st.nusers; ++i)
		if (st.users[i].id == id)
			return &st.users[i];
	return NULL;
}

static User *find_user_named(const char *name)
{
	for (int i = 0; i < st.nusers; ++i)
		if (name && !strcmp(st.users[i].name, name))
			return &st.users[i];
	return NULL;
}

static Setting *find_string(unsigned int user, const char *section, const char *key)
{
	for (int i = 0; i < st.nstrings; ++i)
		if (st.strings[i].user == user && !strcmp(st.strings[i].section, section) && !strcmp(st.strings[i].key, key))
			return &st.strings[i];
	return NULL;
}

static Preference *find_pref(unsigned int user, unsigned int creator, int temporary)
{
	for (int i = 0; i < st.nprefs; ++i)
		if (st.prefs[i].user == user && st.prefs[i].creator == creator && st.prefs[i].temporary == temporary)
			return &st.prefs[i];
	return NULL;
}

static Conduit *find_conduit(const char *creator, int system)
{
	if (!valid_creator(creator))
		return NULL;
	for (int i = 0; i < st.nconduits; ++i)
		if (st.conduits[i].system == system && st.conduits[i].info.creator == creator_of(creator))
			return &st.conduits[i];
	return NULL;
}

#define REMOVE(array, count, item) (*(item) = (array)[--(count)])

/* ---- User manager ---- */

short UmGetUserCount(void)
{
	begin();
	return (short)end(st.nusers, 0);
}

int UmGetUserID(short index, unsigned int *id)
{
	begin();
	if (index < 0 || index >= st.nusers)
		return end(ERR_UM_INDEX_OUT_OF_RANGE, 0);
	*id = st.users[index].id;
	return end(0, 0);
}

int UmGetUserName(unsigned int id, char *buffer, short *size)
{
	User *u;
	begin();
	u = find_user(id);
	if (!u)
		return end(ERR_UM_USER_NOT_FOUND, 0);
	if ((int)strlen(u->name) + 1 > *size) {
		*size = (short)(strlen(u->name) + 1);
		return end(ERR_UM_BUFFER_TOO_SMALL, 0);
	}
	strcpy(buffer, u->name);
	*size = (short)strlen(u->name);
	return end(0, 0);
}

int UmGetIDFromName(const char *name, unsigned int *id)
{
	User *u;
	begin();
	u = find_user_named(name);
	if (!u)
		return end(ERR_UM_USER_NOT_FOUND, 0);
	*id = u->id;
	return end(0, 0);
}

int UmIsUserProfile(unsigned int id)
{
	begin();
	return end(find_user(id) ? 0 : ERR_UM_USER_NOT_FOUND, 0);
}

/* Removes the user with everything kept for it. */
int UmDeleteUser(unsigned int id)
{
	User *u;
	int i;
	begin();
	u = find_user(id);
	if (!u)
		return end(ERR_UM_USER_NOT_FOUND, 0);
	for (i = st.ninstalls - 1; i >= 0; --i)
		if (!strcmp(st.installs[i].user, u->name))
			REMOVE(st.installs, st.ninstalls, &st.installs[i]);
	for (i = st.nstrings - 1; i >= 0; --i)
		if (st.strings[i].user == id)
			REMOVE(st.strings, st.nstrings, &st.strings[i]);
	for (i = st.nprefs - 1; i >= 0; --i)
		if (st.prefs[i].user == id)
			REMOVE(st.prefs, st.nprefs, &st.prefs[i]);
	for (i = 0; i < st.nusers - 1; ++i)
		if (&st.users[i] >= u)
			st.users[i] = st.users[i + 1];
	--st.nusers;
	return end(0, 1);
}

/* The size is the buffer's on the way in and the value's length on the way out. A missing key
   gives the default, or ERR_UM_NOT_FOUND when there is none. */
int UmGetString(unsigned int id, const char *section, const char *key, char *buffer, int *size, const char *def)
{
	Setting *s;
	const char *value;
	begin();
	if (!find_user(id))
		return end(ERR_UM_USER_NOT_FOUND, 0);
	s = find_string(id, section, key);
	value = s ? s->value : def;
	if (!value)
		return end(ERR_UM_NOT_FOUND, 0);
	if ((int)strlen(value) + 1 > *size) {
		*size = (int)strlen(value) + 1;
		return end(ERR_UM_BUFFER_TOO_SMALL, 0);
	}
	strcpy(buffer, value);
	*size = (int)strlen(value);
	return end(0, 0);
}

int UmSetString(unsigned int id, const char *section, const char *key, const char *value)
{
	Setting *s;
	begin();
	if (!find_user(id))
		return end(ERR_UM_USER_NOT_FOUND, 0);
	s = find_string(id, section, key);
	if (!s) {
		if (st.nstrings >= MAX_STRINGS)
			return end(ERR_STATE_FILE, 0);
		s = &st.strings[st.nstrings++];
		s->user = id;
		copy(s->section, section, sizeof s->section);
		copy(s->key, key, sizeof s->key);
	}
	copy(s->value, value, sizeof s->value);
	return end(0, 1);
}

/* Deleting a key that is not there is no error. */
int UmDeleteKey(unsigned int id, const char *section, const char *key)
{
	Setting *s;
	begin();
	if (!find_user(id))
		return end(ERR_UM_USER_NOT_FOUND, 0);
	s = find_string(id, section, key);
	if (s)
		REMOVE(st.strings, st.nstrings, s);
	return end(0, s != NULL);
}

static int get_pref(unsigned int id, unsigned int creator, int *action, int temporary)
{
	Preference *p;
	begin();
	if (!find_user(id))
		return end(ERR_UM_USER_NOT_FOUND, 0);
	p = find_pref(id, creator, temporary);
	if (!p)
		return end(ERR_UM_NOT_FOUND, 0);
	*action = p->action;
	return end(0, 0);
}

static int set_pref(unsigned int id, unsigned int creator, int action, int temporary)
{
	Preference *p;
	begin();
	if (!find_user(id))
		return end(ERR_UM_USER_NOT_FOUND, 0);
	p = find_pref(id, creator, temporary);
	if (!p) {
		if (st.nprefs >= MAX_PREFS)
			return end(ERR_STATE_FILE, 0);
		p = &st.prefs[st.nprefs++];
		p->user = id;
		p->creator = creator;
		p->temporary = temporary;
	}
	p->action = action;
	return end(0, 1);
}

int UmGetUserPermSyncPreferences(unsigned int id, unsigned int creator, int *action) { return get_pref(id, creator, action, 0); }
int UmGetUserTempSyncPreferences(unsigned int id, unsigned int creator, int *action) { return get_pref(id, creator, action, 1); }
int UmSetUserPermSyncPreferences(unsigned int id, unsigned int creator, int action) { return set_pref(id, creator, action, 0); }
int UmSetUserTempSyncPreferences(unsigned int id, unsigned int creator, int action) { return set_pref(id, creator, action, 1); }

/* Removing a temporary preference that is not there is no error. */
int UmRemoveUserTempSyncPreferences(unsigned int id, unsigned int creator)
{
	Preference *p;
	begin();
	if (!find_user(id))
		return end(ERR_UM_USER_NOT_FOUND, 0);
	p = find_pref(id, creator, 1);
	if (p)
		REMOVE(st.prefs, st.nprefs, p);
	return end(0, p != NULL);
}

/* ---- Conduit manager ---- */

int CmIsCurrentUserAdmin(void)
{
	begin();
	return end(st.admin, 0);
}

unsigned short CmGetLibVersion(void)
{
	begin();
	return (unsigned short)end(st.version, 0);
}

int CmConvertStringToCreatorID(const char *text, unsigned int *creator)
{
	if (!valid_creator(text))
		return ERR_INVALID_CREATOR_ID;
	*creator = creator_of(text);
	return 0;
}

int CmConvertCreatorIDToString(unsigned int creator, char *buffer, int *size)
{
	if (*size < 5) {
		*size = 5;
		return ERR_CM_BUFFER_TOO_SMALL;
	}
	creator_text(creator, buffer);
	*size = 4;
	return 0;
}

/* System conduits need version 3 of the library and an administrator. */
static int check_system(int system)
{
	if (system && st.version < 3)
		return ERR_NOT_SUPPORTED;
	if (system && !st.admin)
		return ERR_NOT_ADMIN;
	return 0;
}

/* Hands back a global handle (see GlobalLock) holding a copy of the conduit's record. */
int CmGetConduitByCreator(const char *creator, void **handle)
{
	Conduit *c;
	CmConduitType *copy_of;
	begin();
	if (!valid_creator(creator))
		return end(ERR_INVALID_CREATOR_ID, 0);
	c = find_conduit(creator, 0);
	if (!c)
		return end(ERR_NO_CONDUIT, 0);
	copy_of = malloc(sizeof *copy_of);
	*copy_of = c->info;
	*handle = copy_of;
	return end(0, 0);
}

int CmGetSystemConduitByCreator(const char *creator, CmConduitType *info)
{
	Conduit *c;
	int result;
	begin();
	if ((result = check_system(1)) < 0)
		return end(result, 0);
	if (!valid_creator(creator))
		return end(ERR_INVALID_CREATOR_ID, 0);
	c = find_conduit(creator, 1);
	if (!c)
		return end(ERR_NO_CONDUIT, 0);
	*info = c->info;
	return end(0, 0);
}

static int install(const char *creator, int type, int system)
{
	Conduit *c;
	int result;
	begin();
	if ((result = check_system(system)) < 0)
		return end(result, 0);
	if (!valid_creator(creator))
		return end(ERR_INVALID_CREATOR_ID, 0);
	if (find_conduit(creator, system))
		return end(ERR_CREATORID_ALREADY_IN_USE, 0);
	if (st.nconduits >= MAX_CONDUITS)
		return end(ERR_STATE_FILE, 0);
	c = &st.conduits[st.nconduits++];
	memset(c, 0, sizeof *c);
	c->system = system;
	c->info.creator = creator_of(creator);
	c->info.type = type;
	c->info.priority = 2;
	return end(0, 1);
}

static int remove_conduit(const char *creator, int system)
{
	Conduit *c;
	int result;
	begin();
	if ((result = check_system(system)) < 0)
		return end(result, 0);
	if (!valid_creator(creator))
		return end(ERR_INVALID_CREATOR_ID, 0);
	c = find_conduit(creator, system);
	if (!c)
		return end(ERR_NO_CONDUIT, 0);
	REMOVE(st.conduits, st.nconduits, c);
	return end(0, 1);
}

enum Field { NAME, TITLE, DIRECTORY, FILENAME, REMOTE };

static int set_field(const char *creator, int system, enum Field field, const char *value)
{
	Conduit *c;
	int result;
	char *to;
	begin();
	if ((result = check_system(system)) < 0)
		return end(result, 0);
	if (!valid_creator(creator))
		return end(ERR_INVALID_CREATOR_ID, 0);
	c = find_conduit(creator, system);
	if (!c)
		return end(ERR_NO_CONDUIT, 0);
	to = field == NAME ? c->info.name : field == TITLE ? c->info.title : field == DIRECTORY ? c->info.directory
		: field == FILENAME ? c->info.file : c->info.remote;
	copy(to, value, TEXT);
	return end(0, 1);
}

static int set_priority(const char *creator, int system, unsigned int priority)
{
	Conduit *c;
	int result;
	begin();
	if ((result = check_system(system)) < 0)
		return end(result, 0);
	if (!valid_creator(creator))
		return end(ERR_INVALID_CREATOR_ID, 0);
	c = find_conduit(creator, system);
	if (!c)
		return end(ERR_NO_CONDUIT, 0);
	c->info.priority = (int)priority;
	return end(0, 1);
}

int CmInstallCreator(const char *creator, int type) { return install(creator, type, 0); }
int CmInstallSystemCreator(const char *creator, int type) { return install(creator, type, 1); }
int CmRemoveConduitByCreatorID(const char *creator) { return remove_conduit(creator, 0); }
int CmRemoveSystemConduitByCreatorID(const char *creator) { return remove_conduit(creator, 1); }
int CmSetCreatorName(const char *creator, const char *value) { return set_field(creator, 0, NAME, value); }
int CmSetCreatorTitle(const char *creator, const char *value) { return set_field(creator, 0, TITLE, value); }
int CmSetCreatorDirectory(const char *creator, const char *value) { return set_field(creator, 0, DIRECTORY, value); }
int CmSetCreatorFile(const char *creator, const char *value) { return set_field(creator, 0, FILENAME, value); }
int CmSetCreatorRemote(const char *creator, const char *value) { return set_field(creator, 0, REMOTE, value); }
int CmSetCreatorPriority(const char *creator, unsigned int priority) { return set_priority(creator, 0, priority); }
int CmSetSystemCreatorName(const char *creator, const char *value) { return set_field(creator, 1, NAME, value); }
int CmSetSystemCreatorTitle(const char *creator, const char *value) { return set_field(creator, 1, TITLE, value); }
int CmSetSystemCreatorDirectory(const char *creator, const char *value) { return set_field(creator, 1, DIRECTORY, value); }
int CmSetSystemCreatorFile(const char *creator, const char *value) { return set_field(creator, 1, FILENAME, value); }
int CmSetSystemCreatorRemote(const char *creator, const char *value) { return set_field(creator, 1, REMOTE, value); }
int CmSetSystemCreatorPriority(const char *creator, unsigned int priority) { return set_priority(creator, 1, priority); }

/* Global handles are plain fixed blocks here: locking gives the block itself. */
void *GlobalLock(void *handle) { return handle; }
int GlobalUnlock(void *handle) { (void)handle; return 0; }
void *GlobalFree(void *handle) { free(handle); return NULL; }

/* ---- HotSync manager ---- */

/* The status is nonzero while the running manager synchronises a handheld. */
int HsGetSyncStatus(unsigned int *status)
{
	begin();
	*status = (unsigned int)(st.running && st.syncing);
	return end(0, 0);
}

/* The manager reads the installed conduits again; the count of refreshes is kept. */
int HsRefreshConduitInfo(void)
{
	begin();
	++st.refreshes;
	return end(0, 1);
}

/* Sets the manager's state: 0 closes it, 1 starts it, 2 restarts it. */
int JmSynchronize(int action, unsigned int flags)
{
	(void)flags;
	begin();
	if (action < 0 || action > 2)
		return end(ERR_HS_INVALID_ACTION, 0);
	st.running = action != 0;
	st.syncing = 0;
	return end(0, 1);
}

/* ---- Install tool ---- */

/* Queues a database file for the user's next HotSync. */
int PltInstallFile(const char *user, const char *path)
{
	int i;
	begin();
	if (!find_user_named(user))
		return end(ERR_UM_USER_NOT_FOUND, 0);
	if (!path || access(path, R_OK) != 0)
		return end(ERR_PLT_FILE_NOT_FOUND, 0);
	for (i = 0; i < st.ninstalls; ++i)
		if (!strcmp(st.installs[i].user, user) && !strcmp(st.installs[i].path, path))
			return end(0, 0);
	if (st.ninstalls >= MAX_INSTALLS)
		return end(ERR_STATE_FILE, 0);
	copy(st.installs[st.ninstalls].user, user, TEXT);
	copy(st.installs[st.ninstalls].path, path, LONGTEXT);
	++st.ninstalls;
	return end(0, 1);
}

int PltRemoveInstallFile(const char *user, const char *path)
{
	int i;
	begin();
	if (!find_user_named(user))
		return end(ERR_UM_USER_NOT_FOUND, 0);
	for (i = 0; i < st.ninstalls; ++i)
		if (!strcmp(st.installs[i].user, user) && path && !strcmp(st.installs[i].path, path)) {
			REMOVE(st.installs, st.ninstalls, &st.installs[i]);
			return end(0, 1);
		}
	return end(ERR_PLT_NOT_QUEUED, 0);
}
