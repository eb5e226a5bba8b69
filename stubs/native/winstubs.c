/* Stand-in for the Windows DLLs that the code declares with "Declare ... Lib", built into
 * libwinstubs.so by Stubs.vbproj and mapped by the dllmap entries of winstubs.dll.config:
 *   kernel32            GetPrivateProfileStringA / WritePrivateProfileStringA: INI files read and
 *                       written for real (backslash paths accepted).
 *   BQNewDB2015x64      gf_CreateAccessDatabase: creates a company database, a SQLite file, by running
 *                       the schema file: $WEBSUITE_SCHEMA, else schema.sql in strPath, else
 *                       004_WebSuite/site/App_Data/schema.sql found from where this library sits
 *                       (stubs/obj/native or a site's bin); gf_CreateSQLDatabase refuses (no SQL Server).
 *   BQConnection2015x64 GetDBConnectString: no connection string is registered here, so it fails.
 *   BQTimeLock2015x64   the licence library: every call refuses (nonzero).
 * Strings arrive as VB "ByVal As String" buffers: a text written back never passes their length. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <unistd.h>

/* The few libsqlite3 calls used, declared here so no -dev package is needed. */
typedef struct sqlite3 sqlite3;
int sqlite3_open_v2(const char *filename, sqlite3 **db, int flags, const char *vfs);
int sqlite3_exec(sqlite3 *db, const char *sql, void *cb, void *arg, char **errmsg);
int sqlite3_close(sqlite3 *db);
const char *sqlite3_errmsg(sqlite3 *db);
void sqlite3_free(void *p);
#define SQLITE_OPEN_READWRITE 0x02
#define SQLITE_OPEN_CREATE 0x04

static char *unix_path(const char *p)
{
    char *s = strdup(p ? p : ""), *c;
    for (c = s; *c; c++)
        if (*c == '\\') *c = '/';
    return s;
}

/* Writes text into a caller's buffer without passing its present length. */
static void put_text(char *buf, const char *text)
{
    size_t room, n;
    if (!buf) return;
    room = strlen(buf);
    n = strlen(text);
    if (n > room) n = room;
    memcpy(buf, text, n);
    buf[n] = 0;
}

static char *read_file(const char *path)
{
    FILE *f = fopen(path, "rb");
    long n;
    char *s;
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    s = malloc(n + 1);
    if (fread(s, 1, n, f) != (size_t)n) n = 0;
    s[n] = 0;
    fclose(f);
    return s;
}

/* ---------- kernel32: INI files ---------- */

static char *trim(char *s)
{
    char *e;
    while (*s && isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Copies up to size-1 chars and a terminator; returns the count copied. */
static int copy_out(char *out, int size, const char *text, size_t len)
{
    if (size <= 0) return 0;
    if (len > (size_t)size - 1) len = size - 1;
    memcpy(out, text, len);
    out[len] = 0;
    return (int)len;
}

/* Appends one name to a NUL-separated list that ends with two NULs. */
static void list_add(char *out, int size, int *used, const char *name)
{
    size_t n = strlen(name);
    if (*used + (int)n + 2 > size) n = size - *used - 2 > 0 ? size - *used - 2 : 0;
    memcpy(out + *used, name, n);
    *used += n;
    out[(*used)++] = 0;
    out[*used] = 0;
}

int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                             char *out, int size, const char *file)
{
    char *path = unix_path(file), *text = read_file(path), *line, *save = NULL;
    int in_section = 0, used = 0;
    free(path);
    if (size <= 0) { free(text); return 0; }
    out[0] = 0;
    if (size > 1) out[1] = 0;
    if (text) {
        for (line = strtok_r(text, "\n", &save); line; line = strtok_r(NULL, "\n", &save)) {
            char *l = trim(line), *eq;
            if (*l == '[') {
                char *end = strchr(l, ']');
                if (end) *end = 0;
                in_section = app && strcasecmp(trim(l + 1), app) == 0;
                if (!app) list_add(out, size, &used, trim(l + 1));
                continue;
            }
            if (!in_section || *l == ';' || !(eq = strchr(l, '='))) continue;
            *eq = 0;
            if (!key) { list_add(out, size, &used, trim(l)); continue; }
            if (strcasecmp(trim(l), key) == 0) {
                char *v = trim(eq + 1);
                size_t n = strlen(v);
                if (n >= 2 && (v[0] == '"' || v[0] == '\'') && v[n - 1] == v[0]) { v++; n -= 2; }
                used = copy_out(out, size, v, n);
                free(text);
                return used;
            }
        }
        free(text);
    }
    if (!app || !key) return used;
    {
        char *d = strdup(def ? def : ""), *e = d + strlen(d);
        while (e > d && e[-1] == ' ') *--e = 0;
        used = copy_out(out, size, d, strlen(d));
        free(d);
    }
    return used;
}

/* Sets, adds or deletes (value NULL) a key, or deletes a section (key NULL). */
int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
    char *path, *text, *p, *eol;
    const char *nl;
    FILE *f;
    int in_section = 0, found_section = 0, done = 0;
    if (!app) return 1;
    path = unix_path(file);
    text = read_file(path);
    if (!text) text = strdup("");
    nl = strstr(text, "\r\n") ? "\r\n" : "\n";
    f = fopen(path, "wb");
    free(path);
    if (!f) { free(text); return 0; }
    for (p = text; *p; p = eol) {
        char *next = strchr(p, '\n'), *l, *eq;
        size_t len;
        eol = next ? next + 1 : p + strlen(p);
        len = eol - p;
        l = strndup(p, len);
        {
            char *t = trim(l);
            if (*t == '[') {
                char *end = strchr(t, ']');
                if (end) *end = 0;
                if (in_section && !done && key && value) {
                    fprintf(f, "%s=%s%s", key, value, nl);
                    done = 1;
                }
                in_section = strcasecmp(trim(t + 1), app) == 0;
                if (in_section) found_section = 1;
                if (in_section && !key) { free(l); continue; }
            } else if (in_section) {
                if (!key) { free(l); continue; }
                if (!done && (eq = strchr(t, '=')) && (*eq = 0, strcasecmp(trim(t), key) == 0)) {
                    if (value) fprintf(f, "%s=%s%s", key, value, nl);
                    done = 1;
                    free(l);
                    continue;
                }
            }
        }
        free(l);
        if (!next && len > 0) {
            fwrite(p, 1, len, f);
            fputs(nl, f);
        } else {
            fwrite(p, 1, len, f);
        }
    }
    if (!done && key && value) {
        if (!found_section) fprintf(f, "[%s]%s", app, nl);
        fprintf(f, "%s=%s%s", key, value, nl);
    }
    free(text);
    return fclose(f) == 0;
}

/* ---------- BQNewDB2015x64 ---------- */

static char *find_schema(const char *given)
{
    const char *env = getenv("WEBSUITE_SCHEMA");
    char buf[4096];
    Dl_info info;
    if (env && *env) return read_file(env);
    if (given && *given) {
        char *dir = unix_path(given), *s;
        snprintf(buf, sizeof buf, "%s/schema.sql", dir);
        free(dir);
        if ((s = read_file(buf))) return s;
    }
    if (dladdr((void *)find_schema, &info) && info.dli_fname) {
        const char *tries[] = { "../App_Data/schema.sql", "../../../004_WebSuite/site/App_Data/schema.sql" };
        char *dir = strdup(info.dli_fname), *slash = strrchr(dir, '/'), *s;
        size_t i;
        if (slash) *slash = 0; else strcpy(dir, ".");
        for (i = 0; i < sizeof tries / sizeof *tries; i++) {
            snprintf(buf, sizeof buf, "%s/%s", dir, tries[i]);
            if ((s = read_file(buf))) { free(dir); return s; }
        }
        free(dir);
    }
    return NULL;
}

int gf_CreateAccessDatabase(const char *version, const char *dataFile, char *errMessage, const char *path)
{
    char *file = unix_path(dataFile), *schema, *err = NULL;
    sqlite3 *db = NULL;
    int rc;
    (void)version;
    if (access(file, F_OK) == 0) { put_text(errMessage, "The data file already exists."); free(file); return 1; }
    schema = find_schema(path);
    if (!schema) { put_text(errMessage, "The database schema file was not found."); free(file); return 2; }
    rc = sqlite3_open_v2(file, &db, SQLITE_OPEN_READWRITE | SQLITE_OPEN_CREATE, NULL);
    if (rc == 0) rc = sqlite3_exec(db, schema, NULL, NULL, &err);
    if (rc != 0) {
        put_text(errMessage, err ? err : (db ? sqlite3_errmsg(db) : "The data file could not be created."));
        sqlite3_free(err);
        sqlite3_close(db);
        unlink(file);
    } else {
        sqlite3_close(db);
    }
    free(schema);
    free(file);
    return rc == 0 ? 0 : 3;
}

int gf_CreateSQLDatabase(const char *version, const char *server, const char *user, const char *password,
                         const char *dataFile, char *errMessage, const char *defPath, const char *winAuth,
                         int creativeArchive, int useSQLDMO)
{
    (void)version; (void)server; (void)user; (void)password; (void)dataFile;
    (void)defPath; (void)winAuth; (void)creativeArchive; (void)useSQLDMO;
    put_text(errMessage, "No SQL Server is available here.");
    return 1;
}

/* ---------- BQConnection2015x64 ---------- */

int GetDBConnectString(const char *appTitle, const char *appPath, char *connectionString,
                       char *dbFilePath, char *errMsg, char *regKeySearched)
{
    (void)appTitle; (void)appPath; (void)connectionString; (void)dbFilePath; (void)regKeySearched;
    put_text(errMsg, "No connection string is registered here.");
    return 1;
}

/* ---------- BQTimeLock2015x64: the licence library always refuses ---------- */

int CheckTimeLockInternal(const char *coName, const char *prodCode, const char *appendChars,
                          const char *appName, const char *helpFile, int helpMapID, int fromUserManag)
{
    (void)coName; (void)prodCode; (void)appendChars; (void)appName; (void)helpFile; (void)helpMapID; (void)fromUserManag;
    return 1;
}

int IsRegKeyOK(const char *regKey, const char *coName, const char *prodCode, const char *appendChars)
{
    (void)regKey; (void)coName; (void)prodCode; (void)appendChars;
    return 1;
}

int IsLicKeyOk(const char *licKey, const char *nUsers, const char *coName, const char *prodCode, const char *appendChars)
{
    (void)licKey; (void)nUsers; (void)coName; (void)prodCode; (void)appendChars;
    return 1;
}

int gf_WriteRegKey(const char *regKey, const char *appCode, const char *appendChars)
{
    (void)regKey; (void)appCode; (void)appendChars;
    return 1;
}

int RegisterEval(const char *evalKey, const char *appCode, const char *appChars)
{
    (void)evalKey; (void)appCode; (void)appChars;
    return 1;
}
