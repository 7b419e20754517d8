/*
 * Win32.c - stand-in for the few user32 / gdi32 entry points the add-ins declare, for Mono on
 * Linux (mapped with <dllmap> in each add-in's .dll.config):
 *   GetDC / ReleaseDC          a dummy screen DC
 *   EnumFontFamiliesExA        one callback for the named family, its FONTSIGNATURE code-page
 *                              bits taken from fontconfig's language coverage of the family
 *   PostMessageA               posts to Mono's own WinForms message queue (XplatUI.PostMessage,
 *                              reached through Mono's embedding API), so the window receives it
 */
#include <fontconfig/fontconfig.h>
#include <dlfcn.h>
#include <string.h>
#include <stdint.h>

#define EXPORT __attribute__((visibility("default")))

/* the A layouts the callers declare: LOGFONTA (60 bytes), ENUMLOGFONTEXA, NEWTEXTMETRICEXA */
#define LF_FACE_OFFSET 28
#define LF_FACESIZE 32
#define NTM_FONTSIG_CSB0 (72 + 16)    /* NEWTEXTMETRICA is 72 bytes, then fsUsb[4] */

typedef int (*FONTENUMPROC)(void *lpelfe, void *lpntme, int fontType, intptr_t lParam);

EXPORT void *GetDC(void *hwnd) { (void)hwnd; return (void *)1; }
EXPORT int ReleaseDC(void *hwnd, void *hdc) { (void)hwnd; (void)hdc; return 1; }

/* code-page bits (FONTSIGNATURE.fsCsb[0]) and the fontconfig language that stands for each */
static const struct { const char *lang; uint32_t bit; } pages[] = {
    { "en", 0x1 },          /* Latin 1 */
    { "ja", 0x20000 },      /* Shift JIS */
    { "zh-cn", 0x40000 },   /* Simplified Chinese (GB 2312) */
    { "ko", 0x80000 },      /* Korean Wansung */
    { "zh-tw", 0x100000 },  /* Traditional Chinese (Big5) */
};

static uint32_t code_pages(const char *family)
{
    uint32_t bits = 0;
    FcPattern *pat = FcPatternCreate();
    FcObjectSet *os = FcObjectSetBuild(FC_LANG, (char *)0);
    FcFontSet *fs;
    int i, j;

    FcPatternAddString(pat, FC_FAMILY, (const FcChar8 *)family);
    fs = FcFontList(0, pat, os);
    for (i = 0; fs && i < fs->nfont; i++) {
        FcLangSet *ls;
        if (FcPatternGetLangSet(fs->fonts[i], FC_LANG, 0, &ls) != FcResultMatch) continue;
        for (j = 0; j < (int)(sizeof pages / sizeof pages[0]); j++)
            if (FcLangSetHasLang(ls, (const FcChar8 *)pages[j].lang) == FcLangEqual) bits |= pages[j].bit;
    }
    if (fs) FcFontSetDestroy(fs);
    FcObjectSetDestroy(os);
    FcPatternDestroy(pat);
    return bits;
}

EXPORT int EnumFontFamiliesExA(void *hdc, const unsigned char *logFont, FONTENUMPROC proc, intptr_t lParam, int flags)
{
    unsigned char elfe[LF_FACE_OFFSET + LF_FACESIZE + 64 + 2 * LF_FACESIZE];
    unsigned char ntme[NTM_FONTSIG_CSB0 + 8];
    char face[LF_FACESIZE + 1];
    uint32_t bits;
    (void)hdc; (void)flags;

    if (!logFont || !proc || !FcInit()) return 0;
    memcpy(face, logFont + LF_FACE_OFFSET, LF_FACESIZE);
    face[LF_FACESIZE] = 0;
    bits = code_pages(face);
    if (!bits) return 1;                     /* no such family: no callback */
    memset(elfe, 0, sizeof elfe);
    memcpy(elfe, logFont, LF_FACE_OFFSET + LF_FACESIZE);
    memset(ntme, 0, sizeof ntme);
    memcpy(ntme + NTM_FONTSIG_CSB0, &bits, 4);
    return proc(elfe, ntme, 4 /* TRUETYPE_FONTTYPE */, lParam);
}

/* PostMessageA runs on a managed thread (a P/Invoke), so the embedding API can be called at once */
EXPORT int PostMessageA(intptr_t hwnd, int msg, intptr_t wParam, intptr_t lParam)
{
    void *(*image_loaded)(const char *) = dlsym(RTLD_DEFAULT, "mono_image_loaded");
    void *(*class_from_name)(void *, const char *, const char *) = dlsym(RTLD_DEFAULT, "mono_class_from_name");
    void *(*method_from_name)(void *, const char *, int) = dlsym(RTLD_DEFAULT, "mono_class_get_method_from_name");
    void *(*runtime_invoke)(void *, void *, void **, void **) = dlsym(RTLD_DEFAULT, "mono_runtime_invoke");
    void *(*object_unbox)(void *) = dlsym(RTLD_DEFAULT, "mono_object_unbox");
    void *img, *klass, *method, *exc = 0, *ret;
    void *args[4] = { &hwnd, &msg, &wParam, &lParam };

    if (!image_loaded || !class_from_name || !method_from_name || !runtime_invoke || !object_unbox) return 0;
    if (!(img = image_loaded("System.Windows.Forms"))) return 0;
    if (!(klass = class_from_name(img, "System.Windows.Forms", "XplatUI"))) return 0;
    if (!(method = method_from_name(klass, "PostMessage", 4))) return 0;
    ret = runtime_invoke(method, 0, args, &exc);
    return !exc && ret && *(unsigned char *)object_unbox(ret);
}
