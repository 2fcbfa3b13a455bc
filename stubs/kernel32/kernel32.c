/* Stand-in for the kernel32 entry points the programs declare (INI profile files, SetThreadExecutionState), built as libkernel32.so for Mono on Linux. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Windows path -> Linux path. */
static char *fix_path(const char *p)
{
    char *s = strdup(p), *c;
    for (c = s; *c; c++) if (*c == '\\') *c = '/';
    return s;
}

static char *load(const char *path, size_t *n)
{
    FILE *f = fopen(path, "rb");
    if (!f) return NULL;
    fseek(f, 0, SEEK_END); long len = ftell(f); fseek(f, 0, SEEK_SET);
    char *t = malloc(len + 1);
    *n = fread(t, 1, len, f); t[*n] = 0;
    fclose(f);
    if (*n >= 3 && !memcmp(t, "\xEF\xBB\xBF", 3)) { memmove(t, t + 3, *n - 2); *n -= 3; }
    return t;
}

typedef struct { const char *p; size_t len, full; } line_t;  /* len: text without EOL, full: with EOL */

static line_t *split(const char *t, size_t n, int *count)
{
    line_t *l = NULL; int c = 0; size_t i = 0;
    while (i < n) {
        size_t j = i; while (j < n && t[j] != '\n') j++;
        size_t e = j; if (e > i && t[e - 1] == '\r') e--;
        l = realloc(l, sizeof(line_t) * (c + 1));
        l[c].p = t + i; l[c].len = e - i; l[c].full = (j < n ? j + 1 : j) - i; c++;
        i = j + 1;
    }
    *count = c; return l;
}

static void trim(const char **s, size_t *n)
{
    while (*n && (**s == ' ' || **s == '\t')) (*s)++, (*n)--;
    while (*n && ((*s)[*n - 1] == ' ' || (*s)[*n - 1] == '\t')) (*n)--;
}

static int same(const char *s, size_t n, const char *name)
{
    return strlen(name) == n && strncasecmp(s, name, n) == 0;
}

/* Section header: returns 1 and its trimmed name. */
static int header(const line_t *l, const char **nm, size_t *nn)
{
    const char *s = l->p; size_t n = l->len; trim(&s, &n);
    if (!n || *s != '[') return 0;
    const char *e = memchr(s, ']', n);
    *nm = s + 1; *nn = (e ? (size_t)(e - s) : n) - 1; trim(nm, nn);
    return 1;
}

/* Key line: returns 1, its trimmed key and value (a line without '=' is a key with no value). */
static int entry(const line_t *l, const char **k, size_t *kn, const char **v, size_t *vn)
{
    const char *s = l->p; size_t n = l->len; trim(&s, &n);
    if (!n || *s == ';') return 0;
    const char *eq = memchr(s, '=', n);
    *k = s; *kn = eq ? (size_t)(eq - s) : n; trim(k, kn);
    *v = eq ? eq + 1 : s + n; *vn = eq ? n - (eq + 1 - s) : 0; trim(v, vn);
    return 1;
}

/* Finds the section [first line, end) and the key line inside it (-1 when missing). */
static void locate(line_t *l, int c, const char *app, const char *key, int *sec, int *end, int *kl)
{
    const char *nm, *k, *v; size_t nn, kn, vn; int i;
    *sec = *kl = -1; *end = c;
    for (i = 0; i < c; i++)
        if (header(&l[i], &nm, &nn)) {
            if (*sec >= 0) { *end = i; break; }
            if (same(nm, nn, app)) *sec = i;
        } else if (*sec >= 0 && *kl < 0 && key && entry(&l[i], &k, &kn, &v, &vn) && same(k, kn, key)) *kl = i;
}

int GetPrivateProfileString(const char *app, const char *key, const char *def, char *buf, int size, const char *file)
{
    if (!buf || size <= 0) return 0;
    const char *val = NULL, *k; size_t vn = 0, kn, n; int c = 0, sec, end, kl;
    char *path = file ? fix_path(file) : NULL, *text = path ? load(path, &n) : NULL;
    line_t *l = text ? split(text, n, &c) : NULL;
    if (!app || !key) { buf[0] = 0; free(l); free(text); free(path); return 0; }  /* name lists: not used by the callers */
    if (l) { locate(l, c, app, key, &sec, &end, &kl); if (kl >= 0) entry(&l[kl], &k, &kn, &val, &vn); }
    if (val) {
        if (vn >= 2 && (*val == '"' || *val == '\'') && val[vn - 1] == *val) val++, vn -= 2;
    } else {
        val = def ? def : ""; vn = strlen(val);
        while (vn && val[vn - 1] == ' ') vn--;
    }
    if (vn > (size_t)size - 1) { vn = size - 1; while (vn && (val[vn] & 0xC0) == 0x80) vn--; }
    memcpy(buf, val, vn); buf[vn] = 0;
    free(l); free(text); free(path);
    return (int)vn;
}

static int write_profile(const char *app, const char *key, const char *str, const char *file)
{
    size_t n = 0; int c = 0, sec, end, kl, i, from = -1, to = -1, at = -1;
    char *path = fix_path(file), *text = load(path, &n);
    line_t *l = text ? split(text, n, &c) : NULL;
    const char *eol = (!text || strstr(text, "\r\n") || !strchr(text, '\n')) ? "\r\n" : "\n";
    locate(l, c, app, key, &sec, &end, &kl);
    if (!key) { if (sec < 0) goto ok; from = sec; to = end; }   /* no key: delete the section */
    else if (!str) { if (kl < 0) goto ok; from = kl; to = kl + 1; }   /* no value: delete the key */
    else if (kl >= 0) { from = kl; to = kl + 1; at = kl; }   /* replace the value */
    else if (sec >= 0) { for (at = end; at - 1 > sec && l[at - 1].len == 0; at--); from = to = at; }  /* add after the section's last line */
    else from = to = at = c;   /* new section at the end */
    FILE *f = fopen(path, "wb");
    if (!f) { free(l); free(text); free(path); return 0; }
    for (i = 0; i < c; i++) {
        if (i == at) {
            if (kl >= 0) { const char *k, *v; size_t kn, vn; entry(&l[kl], &k, &kn, &v, &vn); fprintf(f, "%.*s=%s%s", (int)kn, k, str, eol); }
            else fprintf(f, "%s=%s%s", key, str, eol);
        }
        if (i >= from && i < to) continue;
        fwrite(l[i].p, 1, l[i].full, f);
        if (l[i].full == l[i].len && i == c - 1 && at == c) fputs(eol, f);
    }
    if (at == c) {
        if (sec < 0) fprintf(f, "%s[%s]%s", c && l[c - 1].len ? eol : "", app, eol);
        fprintf(f, "%s=%s%s", key, str, eol);
    }
    fclose(f);
ok:
    free(l); free(text); free(path);
    return 1;
}

/* Mono passes a Declare's ByVal String as VBByRefStr, which it always marshals as UTF-8, even for Declare Unicode (…W). */
int WritePrivateProfileStringW(const char *app, const char *key, const char *str, const char *file)
{
    return app && file ? write_profile(app, key, str, file) : 0;
}

/* Per-thread execution state: returns the previous state; ES_CONTINUOUS makes the new one stay. */
unsigned int SetThreadExecutionState(unsigned int flags)
{
    static __thread unsigned int state = 0x80000000u;
    unsigned int prev = state;
    if (flags & ~0x80000047u) return 0;
    if (flags & 0x80000000u) state = flags;
    return prev;
}
