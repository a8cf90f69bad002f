/*
 * Stand-in for the Microsoft Access ODBC driver ("Microsoft Access Driver (*.mdb)", Jet), which
 * cannot be had here. It hands everything to Debian's SQLite ODBC driver (libsqlite3odbc.so, linked
 * in so that every other entry point resolves from it) and only rewrites, outside quoted strings,
 * what SQLite cannot take:
 *   connect: Dbq=<path> becomes Database=<path> with \ read as /; Driver, SystemDB, UID, Pwd dropped
 *   #yyyy-MM-dd HH:mm#  becomes  'yyyy-MM-dd HH:mm'
 *   IsNull(x)           becomes  (x IS NULL)
 *   CREATE/ALTER TABLE: AUTOINCREMENT becomes INTEGER PRIMARY KEY AUTOINCREMENT, and TEXT becomes
 *   TEXT COLLATE NOCASE (Access compares text without regard to case).
 */
#include <dlfcn.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

typedef short RET;
typedef RET (*CONNFN)(void *, void *, unsigned char *, short, unsigned char *, short, short *, unsigned short);
typedef RET (*SQLFN)(void *, unsigned char *, int);

static void *Real(const char *name)
{
    static void *lib;
    if (!lib) lib = dlopen("libsqlite3odbc.so", RTLD_NOW);
    return dlsym(lib, name);
}

static int IsWord(char c) { return isalnum((unsigned char)c) || c == '_'; }

/* True when s holds the word w (any case) with no word character right after it. */
static int Word(const char *s, const char *w)
{
    size_t n = strlen(w);
    return strncasecmp(s, w, n) == 0 && !IsWord(s[n]);
}

static char *Rewrite(const char *in, int len)
{
    char *out, *o;
    char isnull[64] = {0};
    int i, depth = 0, quoted = 0, ddl, k;

    if (len < 0) len = strlen(in);
    out = o = malloc(len * 5 + 64);
    while (len > 0 && isspace((unsigned char)*in)) in++, len--;
    k = Word(in, "CREATE") ? 6 : Word(in, "ALTER") ? 5 : 0;
    ddl = k && Word(in + k + strspn(in + k, " \t\r\n"), "TABLE");

    for (i = 0; i < len; i++) {
        char c = in[i];
        int start = i == 0 || !IsWord(in[i - 1]);
        if (c == '\'') quoted = !quoted;
        if (quoted) { *o++ = c; continue; }
        if (c == '#') {
            char *end = memchr(in + i + 1, '#', len - i - 1);
            if (end) {
                *o++ = '\'';
                memcpy(o, in + i + 1, end - in - i - 1);
                o += end - in - i - 1;
                *o++ = '\'';
                i = end - in;
                continue;
            }
        }
        if (start && strncasecmp(in + i, "IsNull(", 7) == 0 && depth < 63) {
            isnull[++depth] = 1;
            *o++ = '(';
            i += 6;
            continue;
        }
        if (c == '(' && depth < 63) isnull[++depth] = 0;
        if (c == ')' && depth > 0 && isnull[depth--]) {
            o = stpcpy(o, " IS NULL)");
            continue;
        }
        if (ddl && start && Word(in + i, "AUTOINCREMENT")) {
            o = stpcpy(o, "INTEGER PRIMARY KEY AUTOINCREMENT");
            i += 12;
            continue;
        }
        if (ddl && start && Word(in + i, "TEXT")) {
            o = stpcpy(o, "TEXT COLLATE NOCASE");
            i += 3;
            continue;
        }
        *o++ = c;
    }
    *o = 0;
    return out;
}

RET SQLExecDirect(void *stmt, unsigned char *sql, int len)
{
    char *s = Rewrite((char *)sql, len);
    RET r = ((SQLFN)Real("SQLExecDirect"))(stmt, (unsigned char *)s, -3);
    free(s);
    return r;
}

RET SQLPrepare(void *stmt, unsigned char *sql, int len)
{
    char *s = Rewrite((char *)sql, len);
    RET r = ((SQLFN)Real("SQLPrepare"))(stmt, (unsigned char *)s, -3);
    free(s);
    return r;
}

RET SQLDriverConnect(void *dbc, void *wnd, unsigned char *in, short len, unsigned char *out,
                     short outmax, short *outlen, unsigned short completion)
{
    char conn[4096] = "NoCreat=1;Database=", *p, *o = conn + strlen(conn);
    const char *s = (const char *)in;
    size_t n = len < 0 ? strlen(s) : (size_t)len;

    for (p = (char *)s; p < s + n; p++) {
        if ((p == s || p[-1] == ';') && strncasecmp(p, "Dbq=", 4) == 0) {
            for (p += 4; p < s + n && *p != ';' && o < conn + sizeof conn - 2; p++)
                *o++ = *p == '\\' ? '/' : *p;
            break;
        }
    }
    *o++ = ';';
    *o = 0;
    return ((CONNFN)Real("SQLDriverConnect"))(dbc, wnd, (unsigned char *)conn, -3, out, outmax,
                                              outlen, completion);
}
