/*
 * JB7Trans.c - STAND-IN for the machine-translation engine (JB7Trans.dll).
 *
 * The add-ins call the engine through VB `Declare ... Lib "JB7Trans"`. The real engine is
 * not available here, so this small library answers those calls under Mono on Linux:
 * clipboard in, clipboard out, on the caller's own thread, with a plain longest-match
 * dictionary "translation". It reaches Mono's WinForms clipboard through Mono's embedding
 * API, resolved at run time (the mono executable exports it).
 *
 * Dictionaries (UTF-8, lines `code<TAB>source<TAB>target`, `#` comments), read at each
 * JSWordAppInitial, later files overriding earlier entries for the same source:
 *   <folder of this .so>/JB7Trans.dic, $HOME/.JB7Trans/user.dic, tm_sc.dic, tm_tc.dic
 * Direction codes: two digits, source then target
 *   (1 Simplified Chinese, 2 Traditional Chinese, 3 English, 4 Korean, 5 Japanese).
 * Set JB7TRANS_DEBUG=1 to get diagnostics on stderr.
 *
 * Build: gcc -shared -fPIC -O2 -o libJB7Trans.so JB7Trans.c -ldl -lpthread
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <pthread.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

#define EXPORT __attribute__((visibility("default")))

/* return codes */
#define RC_BAD_CODE   (-1)   /* unknown direction code */
#define RC_NOT_INIT   (-2)   /* JSWordAppInitial not called for this code (or closed) */
#define RC_BAD_COMM   (-3)   /* nComm not 1, 2 or 4 */
#define RC_CLIP_READ  (-4)   /* clipboard (Mono embedding API) not reachable */
#define RC_CLIP_WRITE (-5)

static const char *lang_name[6] = { "?", "Simplified Chinese", "Traditional Chinese",
                                    "English", "Korean", "Japanese" };
static const char *host_name[4] = { "?", "Word", "Excel", "PowerPoint" };

static void dbg(const char *fmt, ...)
{
    va_list ap;
    if (!getenv("JB7TRANS_DEBUG")) return;
    va_start(ap, fmt);
    fputs("JB7Trans: ", stderr);
    vfprintf(stderr, fmt, ap);
    fputc('\n', stderr);
    va_end(ap);
}

/* "51" -> s=5, t=1; 0 when the code is not two different digits 1..5 */
static int parse_code(const char *code, int *s, int *t)
{
    if (!code || strlen(code) != 2) return 0;
    if (code[0] < '1' || code[0] > '5' || code[1] < '1' || code[1] > '5') return 0;
    if (code[0] == code[1]) return 0;
    *s = code[0] - '0';
    *t = code[1] - '0';
    return 1;
}

/* ------------------------------------------------------------------ state */

static pthread_mutex_t g_lock = PTHREAD_MUTEX_INITIALIZER;   /* guards everything below */
static int g_started;                 /* JSWordStart .. JSWordEnd */
static int g_init[6][6];              /* JSWordAppInitial done for direction [s][t] */
static int g_host[6][6];              /* host given to JSWordAppInitial */
static char g_last_code[3];

typedef struct { int s, t; char *src; char *dst; size_t srclen; } Entry;
static Entry *g_ent;
static int g_nent, g_cap;

#define NFILES 4
typedef struct { char path[1024]; int present; int count; int per[6][6]; } DicFile;
static DicFile g_files[NFILES];
static int g_loaded;

static void add_entry(int s, int t, const char *src, const char *dst)
{
    int i;
    for (i = 0; i < g_nent; i++) {
        if (g_ent[i].s == s && g_ent[i].t == t && strcmp(g_ent[i].src, src) == 0) {
            free(g_ent[i].dst);
            g_ent[i].dst = strdup(dst);
            return;
        }
    }
    if (g_nent == g_cap) {
        int cap = g_cap ? g_cap * 2 : 256;
        Entry *n = realloc(g_ent, cap * sizeof(Entry));
        if (!n) return;
        g_ent = n;
        g_cap = cap;
    }
    g_ent[g_nent].s = s;
    g_ent[g_nent].t = t;
    g_ent[g_nent].src = strdup(src);
    g_ent[g_nent].dst = strdup(dst);
    g_ent[g_nent].srclen = strlen(src);
    g_nent++;
}

static void load_file(DicFile *f)
{
    FILE *fp = fopen(f->path, "r");
    char *line = NULL;
    size_t cap = 0;
    ssize_t len;
    int first = 1;

    f->present = 0;
    f->count = 0;
    memset(f->per, 0, sizeof f->per);
    if (!fp) { dbg("dictionary %s: not present", f->path); return; }
    f->present = 1;
    while ((len = getline(&line, &cap, fp)) >= 0) {
        char *p = line, *src, *dst, *tab;
        int s, t;
        while (len > 0 && (p[len - 1] == '\n' || p[len - 1] == '\r')) p[--len] = 0;
        if (first && (unsigned char)p[0] == 0xEF && (unsigned char)p[1] == 0xBB
            && (unsigned char)p[2] == 0xBF) p += 3;               /* UTF-8 BOM */
        first = 0;
        if (p[0] == 0 || p[0] == '#') continue;
        tab = strchr(p, '\t');
        if (!tab) continue;
        *tab = 0;
        src = tab + 1;
        tab = strchr(src, '\t');
        if (!tab) continue;
        *tab = 0;
        dst = tab + 1;
        if ((tab = strchr(dst, '\t')) != NULL) *tab = 0;   /* ignore extra columns */
        if (!parse_code(p, &s, &t) || src[0] == 0) continue;
        add_entry(s, t, src, dst);
        f->count++;
        f->per[s][t]++;
    }
    free(line);
    fclose(fp);
    dbg("dictionary %s: %d entries", f->path, f->count);
}

/* (re)loads all dictionaries; call with g_lock held */
static void load_all(void)
{
    static const char *user_files[] = { "user.dic", "tm_sc.dic", "tm_tc.dic" };
    Dl_info info;
    const char *home = getenv("HOME");
    int i;

    for (i = 0; i < g_nent; i++) { free(g_ent[i].src); free(g_ent[i].dst); }
    g_nent = 0;

    /* the shipped dictionary lies beside this library */
    memset(&info, 0, sizeof info);
    if (dladdr((void *)&load_all, &info) && info.dli_fname) {
        const char *slash = strrchr(info.dli_fname, '/');
        if (slash)
            snprintf(g_files[0].path, sizeof g_files[0].path, "%.*s/JB7Trans.dic",
                     (int)(slash - info.dli_fname), info.dli_fname);
        else
            snprintf(g_files[0].path, sizeof g_files[0].path, "JB7Trans.dic");
    } else {
        snprintf(g_files[0].path, sizeof g_files[0].path, "JB7Trans.dic");
    }
    for (i = 0; i < 3; i++)
        snprintf(g_files[i + 1].path, sizeof g_files[i + 1].path, "%s/.JB7Trans/%s",
                 home ? home : ".", user_files[i]);
    for (i = 0; i < NFILES; i++) load_file(&g_files[i]);
    g_loaded = 1;
}

/* longest-match replacement, left to right; returns malloc'd text; call with g_lock held */
static char *translate(int s, int t, const char *in)
{
    size_t n = strlen(in), cap = n * 4 + 64, olen = 0, pos = 0;
    char *out = malloc(cap);
    int i;

    if (!out) return NULL;
    while (pos < n) {
        int best = -1;
        size_t bestlen = 0, add;
        const char *piece;
        for (i = 0; i < g_nent; i++) {
            Entry *e = &g_ent[i];
            if (e->s == s && e->t == t && e->srclen > bestlen && e->srclen <= n - pos
                && memcmp(in + pos, e->src, e->srclen) == 0) {
                best = i;
                bestlen = e->srclen;
            }
        }
        if (best >= 0) {
            piece = g_ent[best].dst;
            add = strlen(piece);
            pos += bestlen;
        } else {                                  /* copy one UTF-8 character */
            piece = in + pos;
            add = 1;
            while (pos + add < n && ((unsigned char)in[pos + add] & 0xC0) == 0x80) add++;
            pos += add;
        }
        if (olen + add + 1 > cap) {
            char *o;
            cap = (olen + add + 1) * 2;
            o = realloc(out, cap);
            if (!o) { free(out); return NULL; }
            out = o;
        }
        memcpy(out + olen, piece, add);
        olen += add;
    }
    out[olen] = 0;
    return out;
}

/* ------------------------------------------------- Mono embedding bridge */

static struct {
    int tried, ok;
    void *root;
    void *(*get_root_domain)(void);
    void *(*domain_get)(void);
    void *(*thread_attach)(void *);
    void *(*assembly_name_new)(const char *);
    void *(*assembly_loaded)(void *);
    void *(*assembly_get_image)(void *);
    void *(*image_loaded)(const char *);
    void *(*load_partial)(const char *, int *);
    void *(*class_from_name)(void *, const char *, const char *);
    void *(*method_from_name)(void *, const char *, int);
    void *(*desc_new)(const char *, int);
    void *(*desc_search)(void *, void *);
    void *(*runtime_invoke)(void *, void *, void **, void **);
    void *(*string_new)(void *, const char *);
    char *(*string_to_utf8)(void *);
    int (*string_length)(void *);
    void (*mfree)(void *);
    void *(*object_to_string)(void *, void **);
    void *clip_get, *clip_set, *clip_clear, *msgbox_show;
} M;
static pthread_mutex_t g_mono_lock = PTHREAD_MUTEX_INITIALIZER;

static void *sym(void *handle, const char *name)
{
    void *p = dlsym(RTLD_DEFAULT, name);
    if (!p && handle) p = dlsym(handle, name);
    if (!p) dbg("mono symbol %s not found", name);
    return p;
}

static void *find_swf_image(void)
{
    static const char *name = "System.Windows.Forms";
    void *asm_ = NULL, *aname;
    int status = 0;

    if (M.assembly_name_new && M.assembly_loaded && (aname = M.assembly_name_new(name)) != NULL)
        asm_ = M.assembly_loaded(aname);              /* already loaded by the caller */
    if (asm_) return M.assembly_get_image(asm_);
    if (M.image_loaded) {
        void *img = M.image_loaded(name);
        if (img) return img;
    }
    if (M.load_partial && (asm_ = M.load_partial(name, &status)) != NULL)
        return M.assembly_get_image(asm_);
    return NULL;
}

/* attaches the calling thread if needed; resolves everything once. 1 when usable */
static int mono_ready(void)
{
    pthread_mutex_lock(&g_mono_lock);
    if (!M.tried) {
        void *h = NULL, *img, *klass;
        M.tried = 1;
        if (!dlsym(RTLD_DEFAULT, "mono_runtime_invoke")) {
            h = dlopen("libmonosgen-2.0.so.1", RTLD_LAZY | RTLD_NOLOAD);
            if (!h) h = dlopen("libmonosgen-2.0.so.1", RTLD_LAZY);
        }
#define BIND(field, name) M.field = (__typeof__(M.field))sym(h, name)
        BIND(get_root_domain, "mono_get_root_domain");
        BIND(domain_get, "mono_domain_get");
        BIND(thread_attach, "mono_thread_attach");
        BIND(assembly_name_new, "mono_assembly_name_new");
        BIND(assembly_loaded, "mono_assembly_loaded");
        BIND(assembly_get_image, "mono_assembly_get_image");
        BIND(image_loaded, "mono_image_loaded");
        BIND(load_partial, "mono_assembly_load_with_partial_name");
        BIND(class_from_name, "mono_class_from_name");
        BIND(method_from_name, "mono_class_get_method_from_name");
        BIND(desc_new, "mono_method_desc_new");
        BIND(desc_search, "mono_method_desc_search_in_class");
        BIND(runtime_invoke, "mono_runtime_invoke");
        BIND(string_new, "mono_string_new");
        BIND(string_to_utf8, "mono_string_to_utf8");
        BIND(string_length, "mono_string_length");
        BIND(mfree, "mono_free");
        BIND(object_to_string, "mono_object_to_string");
#undef BIND
        if (M.get_root_domain && M.domain_get && M.thread_attach && M.assembly_get_image
            && M.class_from_name && M.method_from_name && M.runtime_invoke && M.string_new
            && M.string_to_utf8 && M.string_length && M.mfree
            && (M.root = M.get_root_domain()) != NULL) {
            if (!M.domain_get()) M.thread_attach(M.root);
            img = find_swf_image();
            klass = img ? M.class_from_name(img, "System.Windows.Forms", "Clipboard") : NULL;
            if (klass) {
                M.clip_get = M.method_from_name(klass, "GetText", 0);
                M.clip_set = M.method_from_name(klass, "SetText", 1);
                M.clip_clear = M.method_from_name(klass, "Clear", 0);
            }
            klass = img ? M.class_from_name(img, "System.Windows.Forms", "MessageBox") : NULL;
            if (klass && M.desc_new && M.desc_search) {
                void *d = M.desc_new("System.Windows.Forms.MessageBox:Show(string,string)", 1);
                if (d) M.msgbox_show = M.desc_search(d, klass);
            }
            M.ok = M.clip_get && M.clip_set && M.clip_clear;
            dbg("mono bridge: image=%p clipboard=%s messagebox=%s", img,
                M.ok ? "ok" : "MISSING", M.msgbox_show ? "ok" : "MISSING");
        } else {
            dbg("mono bridge: embedding API or root domain not available");
        }
    }
    pthread_mutex_unlock(&g_mono_lock);
    if (M.ok && !M.domain_get()) M.thread_attach(M.root);
    return M.ok;
}

/* invokes a static method; *failed set when it threw */
static void *invoke(void *method, void **args, int *failed)
{
    void *exc = NULL, *ret = M.runtime_invoke(method, NULL, args, &exc);
    *failed = exc != NULL;
    if (exc) {
        void *exc2 = NULL, *s = M.object_to_string ? M.object_to_string(exc, &exc2) : NULL;
        char *msg = (s && !exc2) ? M.string_to_utf8(s) : NULL;
        dbg("managed exception: %s", msg ? msg : "(no text)");
        if (msg) M.mfree(msg);
        return NULL;
    }
    return ret;
}

/* clipboard text as malloc'd UTF-8 ("" when empty); NULL when unreachable */
static char *clip_get(void)
{
    int failed;
    void *str;
    char *u, *r;

    if (!mono_ready()) return NULL;
    str = invoke(M.clip_get, NULL, &failed);
    if (failed) return NULL;
    if (!str) return strdup("");
    u = M.string_to_utf8(str);
    r = strdup(u ? u : "");
    if (u) M.mfree(u);
    return r;
}

static int clip_clear(void)
{
    int failed;
    if (!mono_ready()) return 0;
    invoke(M.clip_clear, NULL, &failed);
    return !failed;
}

/* puts text on the clipboard; returns its length in UTF-16 characters, or -1 */
static int clip_set(const char *text)
{
    void *args[1];
    int failed, n;

    if (!mono_ready()) return -1;
    if (text[0] == 0) return clip_clear() ? 0 : -1;   /* SetText refuses "" */
    args[0] = M.string_new(M.domain_get(), text);
    if (!args[0]) return -1;
    n = M.string_length(args[0]);
    invoke(M.clip_set, args, &failed);
    return failed ? -1 : n;
}

static int message_box(const char *text, const char *caption)
{
    void *args[2];
    int failed;

    if (!mono_ready() || !M.msgbox_show) return 0;
    args[0] = M.string_new(M.domain_get(), text);
    args[1] = M.string_new(M.domain_get(), caption);
    invoke(M.msgbox_show, args, &failed);
    return !failed;
}

/* ------------------------------------------------------- MutexTrans lock */

static pthread_mutex_t g_mx = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t g_mx_cv = PTHREAD_COND_INITIALIZER;
static int g_mx_held;

static int mutex_trans_set(int wait_ms)
{
    struct timespec dl;
    int rc = 0;

    clock_gettime(CLOCK_REALTIME, &dl);
    if (wait_ms > 0) {
        dl.tv_sec += wait_ms / 1000;
        dl.tv_nsec += (long)(wait_ms % 1000) * 1000000L;
        if (dl.tv_nsec >= 1000000000L) { dl.tv_sec++; dl.tv_nsec -= 1000000000L; }
    }
    pthread_mutex_lock(&g_mx);
    while (g_mx_held && wait_ms > 0 && rc != ETIMEDOUT)
        rc = pthread_cond_timedwait(&g_mx_cv, &g_mx, &dl);
    if (g_mx_held) {
        pthread_mutex_unlock(&g_mx);
        return 1;                                 /* busy: another holder has it */
    }
    g_mx_held = 1;
    pthread_mutex_unlock(&g_mx);
    return 0;
}

static void mutex_trans_release(void)
{
    pthread_mutex_lock(&g_mx);
    g_mx_held = 0;
    pthread_cond_broadcast(&g_mx_cv);
    pthread_mutex_unlock(&g_mx);
}

/* other kinds: the last mode/value is recorded */
#define NKINDS 32
static struct { char kind[64]; char mode[16]; int value; } g_kinds[NKINDS];

static void record_kind(const char *kind, const char *mode, int value)
{
    int i;
    for (i = 0; i < NKINDS; i++) {
        if (g_kinds[i].kind[0] == 0 || strcmp(g_kinds[i].kind, kind) == 0) {
            snprintf(g_kinds[i].kind, sizeof g_kinds[i].kind, "%s", kind);
            snprintf(g_kinds[i].mode, sizeof g_kinds[i].mode, "%s", mode ? mode : "");
            g_kinds[i].value = value;
            return;
        }
    }
}

/* ------------------------------------------------------ exported entries */

EXPORT int JSWordStart(void)
{
    pthread_mutex_lock(&g_lock);
    g_started = 1;
    pthread_mutex_unlock(&g_lock);
    dbg("JSWordStart");
    return 0;
}

EXPORT int JSWordEnd(void)
{
    pthread_mutex_lock(&g_lock);
    g_started = 0;
    pthread_mutex_unlock(&g_lock);
    dbg("JSWordEnd");
    return 0;
}

EXPORT int JSWordAppInitial(const char *pszFn, int nArg)
{
    int s, t;
    if (!parse_code(pszFn, &s, &t)) { dbg("JSWordAppInitial(%s): bad code", pszFn ? pszFn : "null"); return RC_BAD_CODE; }
    pthread_mutex_lock(&g_lock);
    load_all();
    g_init[s][t] = 1;
    g_host[s][t] = nArg;
    snprintf(g_last_code, sizeof g_last_code, "%s", pszFn);
    pthread_mutex_unlock(&g_lock);
    dbg("JSWordAppInitial(%s, %d)", pszFn, nArg);
    return 0;
}

EXPORT int JSWordClose(const char *pszFn)
{
    int s, t;
    if (parse_code(pszFn, &s, &t)) {
        pthread_mutex_lock(&g_lock);
        g_init[s][t] = 0;
        pthread_mutex_unlock(&g_lock);
    }
    dbg("JSWordClose(%s)", pszFn ? pszFn : "null");
    return 0;
}

EXPORT int JSWordClipErase(void)
{
    dbg("JSWordClipErase");
    return clip_clear() ? 0 : RC_CLIP_WRITE;
}

EXPORT int JSWordClipTransClip(const char *pszFn, int bmRet, int nComm)
{
    int s, t, ready, n;
    char *in, *out;

    (void)bmRet;
    if (!parse_code(pszFn, &s, &t)) return RC_BAD_CODE;
    if (nComm != 1 && nComm != 2 && nComm != 4) return RC_BAD_COMM;
    pthread_mutex_lock(&g_lock);
    ready = g_init[s][t];
    pthread_mutex_unlock(&g_lock);
    if (!ready) { dbg("JSWordClipTransClip(%s): not initialised", pszFn); return RC_NOT_INIT; }

    in = clip_get();
    if (!in) return RC_CLIP_READ;
    if (in[0] == 0) { free(in); return 0; }
    /* a copied cell ends in CR LF, Excel's row end: the translation is of the text alone */
    n = (int)strlen(in);
    if (n >= 2 && in[n - 2] == '\r' && in[n - 1] == '\n') in[n - 2] = 0;

    pthread_mutex_lock(&g_lock);
    out = translate(s, t, in);
    pthread_mutex_unlock(&g_lock);
    dbg("JSWordClipTransClip(%s, %d, %d): [%s] -> [%s]", pszFn, bmRet, nComm, in, out ? out : "");
    free(in);
    if (!out) return RC_CLIP_WRITE;
    n = clip_set(out);
    free(out);
    return n < 0 ? RC_CLIP_WRITE : n;
}

EXPORT int JSWordKjdllState(const char *pszFn, const char *pszMode, const char *pszKind, int nArg)
{
    const char *mode = pszMode ? pszMode : "";
    const char *kind = pszKind ? pszKind : "";
    int rc = 0;

    if (strcasecmp(kind, "MutexTrans") == 0) {
        if (strcasecmp(mode, "Set") == 0) rc = mutex_trans_set(nArg);
        else if (strcasecmp(mode, "Get") == 0) mutex_trans_release();
    } else {
        pthread_mutex_lock(&g_lock);
        record_kind(kind, mode, nArg);
        pthread_mutex_unlock(&g_lock);
    }
    dbg("JSWordKjdllState(%s, %s, %s, %d) = %d", pszFn ? pszFn : "null", mode, kind, nArg, rc);
    return rc;
}

EXPORT int JSWordTransCfg(const char *pszFn, int nArg)
{
    char text[8192];
    size_t len = 0;
    int s, t, i;

    (void)nArg;
    if (!parse_code(pszFn, &s, &t)) return RC_BAD_CODE;
    pthread_mutex_lock(&g_lock);
    if (!g_loaded) load_all();
    len += snprintf(text + len, sizeof text - len,
                    "JB7Trans (stand-in translation engine)\n\n"
                    "Direction: %s  %s -> %s\nInitialised: %s",
                    pszFn, lang_name[s], lang_name[t], g_init[s][t] ? "yes" : "no");
    if (g_init[s][t] && len < sizeof text)
        len += snprintf(text + len, sizeof text - len, " (host %d %s)", g_host[s][t],
                        g_host[s][t] >= 1 && g_host[s][t] <= 3 ? host_name[g_host[s][t]] : "");
    if (len < sizeof text)
        len += snprintf(text + len, sizeof text - len, "\n\nDictionaries:\n");
    for (i = 0; i < NFILES && len < sizeof text; i++) {
        if (g_files[i].present)
            len += snprintf(text + len, sizeof text - len, "%s  (%d entries, %d for %s)\n",
                            g_files[i].path, g_files[i].count, g_files[i].per[s][t], pszFn);
        else
            len += snprintf(text + len, sizeof text - len, "%s  (not present)\n", g_files[i].path);
    }
    pthread_mutex_unlock(&g_lock);
    dbg("JSWordTransCfg(%s):\n%s", pszFn, text);
    message_box(text, "JB7Trans");
    return 0;
}
