/* winshim.c: stand-in for the Windows DLLs user32, gdi32, kernel32, winspool.drv, advapi32 and shell32,
   and a small replacement for the maker's picture DLLs albumjpegNET1.dll, albumtif.dll and albumpng.dll,
   for IxvoRia under Mono on Linux (mapped by <dllmap> in src/App.config). Only the entries that the
   Declares in src/ call are here. Drawing, bitmaps and pictures go through libgdiplus. The library also
   interposes GdipGetDC, GdipReleaseDC, GdipCreateFromHDC, GdipCreateHBITMAPFromBitmap and
   GdipCreateBitmapFromHBITMAP (Mono maps "gdiplus" to this file), so that HDCs and HBITMAPs are small
   numbers from one table and survive the program's Integer handles on 64-bit Mono.
   The host stand-ins: the printers (below), a registry kept in a small text file, ShellExecute that hands
   the file to xdg-open, the X screen at 96 dpi. Strings arrive as UTF-8 (Mono's "ANSI"). */
#define _GNU_SOURCE
#include <dirent.h>
#include <dlfcn.h>
#include <fnmatch.h>
#include <math.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <sys/wait.h>
#include <unistd.h>

/* ---------------- libgdiplus ---------------- */
typedef int GpStatus;
typedef void GpGraphics, GpImage, GpPen, GpBrush, GpFont, GpFontFamily, GpStringFormat;
typedef uint16_t WCHAR;
typedef struct { float X, Y, Width, Height; } RectF;
typedef struct { int X, Y, Width, Height; } GpRect;
typedef struct { int x, y; } POINT;
typedef struct { int left, top, right, bottom; } RECT;
typedef struct { unsigned Width, Height; int Stride, PixelFormat; void *Scan0; uintptr_t Reserved; char more[96]; } BitmapData;   /* libgdiplus writes its longer form */
typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } GUID;
typedef struct { unsigned id, length; uint16_t type; void *value; } PropertyItem;
typedef struct { GUID Guid; unsigned NumberOfValues, Type; void *Value; } EncoderParameter;
typedef struct { unsigned Count; EncoderParameter Parameter[1]; } EncoderParameters;
typedef struct { unsigned version; void *cb; int noThread, noCodecs; } GdipStartupInput;

extern int gdiplusInitialized;
GpStatus GdiplusStartup(uintptr_t *, const GdipStartupInput *, void *);
GpStatus GdipLoadImageFromFile(const WCHAR *, GpImage **);
GpStatus GdipDisposeImage(GpImage *);
GpStatus GdipCloneImage(GpImage *, GpImage **);
GpStatus GdipGetImageWidth(GpImage *, unsigned *);
GpStatus GdipGetImageHeight(GpImage *, unsigned *);
GpStatus GdipGetImagePixelFormat(GpImage *, int *);
GpStatus GdipCreateBitmapFromScan0(int, int, int, int, void *, GpImage **);
GpStatus GdipBitmapLockBits(GpImage *, const GpRect *, unsigned, int, BitmapData *);
GpStatus GdipBitmapUnlockBits(GpImage *, BitmapData *);
GpStatus GdipBitmapSetResolution(GpImage *, float, float);
GpStatus GdipImageRotateFlip(GpImage *, int);
GpStatus GdipImageGetFrameCount(GpImage *, const GUID *, unsigned *);
GpStatus GdipImageSelectActiveFrame(GpImage *, const GUID *, unsigned);
GpStatus GdipGetPropertyItemSize(GpImage *, unsigned, unsigned *);
GpStatus GdipGetPropertyItem(GpImage *, unsigned, unsigned, PropertyItem *);
GpStatus GdipSaveImageToFile(GpImage *, const WCHAR *, const GUID *, const EncoderParameters *);
GpStatus GdipGetImageGraphicsContext(GpImage *, GpGraphics **);
GpStatus GdipDeleteGraphics(GpGraphics *);
GpStatus GdipFlush(GpGraphics *, int);
GpStatus GdipDrawImageRectRectI(GpGraphics *, GpImage *, int, int, int, int, int, int, int, int, int, void *, void *, void *);
GpStatus GdipSetInterpolationMode(GpGraphics *, int);
GpStatus GdipSetCompositingMode(GpGraphics *, int);
GpStatus GdipCreatePen1(uint32_t, float, int, GpPen **);
GpStatus GdipDeletePen(GpPen *);
GpStatus GdipSetPenDashStyle(GpPen *, int);
GpStatus GdipCreateSolidFill(uint32_t, GpBrush **);
GpStatus GdipCreateHatchBrush(int, uint32_t, uint32_t, GpBrush **);
GpStatus GdipDeleteBrush(GpBrush *);
GpStatus GdipDrawLineI(GpGraphics *, GpPen *, int, int, int, int);
GpStatus GdipDrawLinesI(GpGraphics *, GpPen *, const POINT *, int);
GpStatus GdipDrawRectangleI(GpGraphics *, GpPen *, int, int, int, int);
GpStatus GdipFillRectangleI(GpGraphics *, GpBrush *, int, int, int, int);
GpStatus GdipDrawEllipseI(GpGraphics *, GpPen *, int, int, int, int);
GpStatus GdipFillEllipseI(GpGraphics *, GpBrush *, int, int, int, int);
GpStatus GdipDrawArcI(GpGraphics *, GpPen *, int, int, int, int, float, float);
GpStatus GdipDrawPolygonI(GpGraphics *, GpPen *, const POINT *, int);
GpStatus GdipFillPolygonI(GpGraphics *, GpBrush *, const POINT *, int, int);
GpStatus GdipSetClipRectI(GpGraphics *, int, int, int, int, int);
GpStatus GdipResetClip(GpGraphics *);
GpStatus GdipTranslateWorldTransform(GpGraphics *, float, float, int);
GpStatus GdipRotateWorldTransform(GpGraphics *, float, int);
GpStatus GdipResetWorldTransform(GpGraphics *);
GpStatus GdipCreateFontFamilyFromName(const WCHAR *, void *, GpFontFamily **);
GpStatus GdipGetGenericFontFamilySansSerif(GpFontFamily **);
GpStatus GdipDeleteFontFamily(GpFontFamily *);
GpStatus GdipCreateFont(GpFontFamily *, float, int, int, GpFont **);
GpStatus GdipDeleteFont(GpFont *);
GpStatus GdipStringFormatGetGenericTypographic(GpStringFormat **);
GpStatus GdipCloneStringFormat(GpStringFormat *, GpStringFormat **);
GpStatus GdipSetStringFormatFlags(GpStringFormat *, int);
GpStatus GdipSetStringFormatAlign(GpStringFormat *, int);
GpStatus GdipDeleteStringFormat(GpStringFormat *);
GpStatus GdipDrawString(GpGraphics *, const WCHAR *, int, GpFont *, const RectF *, GpStringFormat *, GpBrush *);
GpStatus GdipMeasureString(GpGraphics *, const WCHAR *, int, GpFont *, const RectF *, GpStringFormat *, RectF *, int *, int *);

enum { PF24RGB = 0x21808, PF32RGB = 0x22009, PF32ARGB = 0x26200A };

static void *real(const char *name) {            /* the libgdiplus entry behind an interposed name */
    static void *h;
    if (!h) h = dlopen("libgdiplus.so.0", RTLD_LAZY | RTLD_NOLOAD);
    if (!h) h = dlopen("libgdiplus.so.0", RTLD_LAZY);
    return h ? dlsym(h, name) : NULL;
}
static void gdip_up(void) {
    if (!gdiplusInitialized) { uintptr_t t; GdipStartupInput in = {1, NULL, 0, 0}; GdiplusStartup(&t, &in, NULL); }
}

/* ---------------- one handle table ---------------- */
enum { K_FREE, K_GDC, K_MEMDC, K_WINDC, K_BITMAP, K_EMF, K_PEN, K_BRUSH, K_FONT, K_PRINTER, K_REGKEY, K_FIND, K_STR, K_PTR };
#define HBASE 0x10000            /* object handles */
#define BBASE 0x20000            /* DIB bits "pointers" */
#define NOBJ 32768
typedef struct {
    int kind, stock;
    void *ptr;                   /* GpGraphics*, GpImage*, DIR*, char*, int* */
    int style, width, color, hatch, weight, italic, underline, esc;   /* pen, brush, font */
    char *text;                  /* font face, registry key, find pattern, printer name */
    void *cache, *cache2;        /* GpPen / GpBrush / GpFont + GpFontFamily */
    int w, h, bpp, stride, topdown, dirty, sel; unsigned char *bits; uint32_t *pal;   /* bitmaps; sel: DCs holding it */
    int pen, brush, font, bitmap, textcolor, bkmode, stretchmode, polyfill, cx, cy, emf; /* DCs */
    int index;                   /* a GetHdc DC: released for the current call */
} Obj;
static Obj T[NOBJ];
static int stock_ready;

static int hnew(int kind, void *p) {
    for (int i = 32; i < NOBJ; i++)
        if (!T[i].kind) { memset(&T[i], 0, sizeof T[i]); T[i].kind = kind; T[i].ptr = p; return HBASE + i; }
    return 0;
}
static Obj *hget(intptr_t h) { intptr_t i = h - HBASE; return (i > 0 && i < NOBJ && T[i].kind) ? &T[i] : NULL; }
static Obj *hkind(intptr_t h, int kind) { Obj *o = hget(h); return o && o->kind == kind ? o : NULL; }
static int hof(Obj *o) { return HBASE + (int)(o - T); }
static void dib_sync(Obj *b);
static int is_dc(Obj *o) { return o && (o->kind == K_GDC || o->kind == K_MEMDC || o->kind == K_WINDC); }
static Obj *dcget(intptr_t h) { Obj *o = hget(h); return is_dc(o) ? o : NULL; }

/* stock objects: GetStockObject index i is table slot i + 1 */
static void stock_init(void) {
    static const int brush[] = {0xFFFFFF, 0xC0C0C0, 0x808080, 0x404040, 0};
    if (stock_ready) return; stock_ready = 1;
    for (int i = 0; i < 5; i++) { T[i + 1].kind = K_BRUSH; T[i + 1].color = brush[i]; }
    T[6].kind = K_BRUSH; T[6].style = 1;                          /* NULL_BRUSH */
    T[7].kind = K_PEN; T[7].color = 0xFFFFFF; T[7].width = 1;      /* WHITE_PEN */
    T[8].kind = K_PEN; T[8].width = 1;                             /* BLACK_PEN */
    T[9].kind = K_PEN; T[9].style = 5;                             /* NULL_PEN */
    for (int i = 10; i <= 18; i++) { T[i].kind = K_FONT; T[i].h = -16; T[i].weight = 400; }   /* fonts */
    T[20].kind = K_BITMAP; T[20].w = T[20].h = 1; T[20].bpp = 1;  /* the 1x1 bitmap of a new memory DC */
    for (int i = 1; i <= 20; i++) T[i].stock = 1;
}
#define STOCK(i) (HBASE + (i) + 1)
#define STOCK_BITMAP (HBASE + 20)

static void obj_free(Obj *o) {
    if (!o || o->stock) return;
    switch (o->kind) {
    case K_BITMAP: case K_EMF: if (o->ptr) GdipDisposeImage(o->ptr); break;
    case K_PEN: if (o->cache) GdipDeletePen(o->cache); break;
    case K_BRUSH: if (o->cache) GdipDeleteBrush(o->cache); break;
    case K_FONT: if (o->cache) GdipDeleteFont(o->cache); if (o->cache2) GdipDeleteFontFamily(o->cache2); break;
    case K_FIND: if (o->ptr) closedir(o->ptr); break;
    case K_STR: free(o->ptr); break;
    }
    free(o->text); free(o->bits); free(o->pal);
    memset(o, 0, sizeof *o);
}

/* small numbers that the program passes where Windows has a pointer */
static void *resolve(void *p) {
    uintptr_t v = (uintptr_t)p;
    if (v >= BBASE && v < BBASE + NOBJ) { Obj *b = hkind(v - BBASE + HBASE, K_BITMAP); if (b && b->bits) { b->dirty = 1; return b->bits; } return NULL; }
    if (v > HBASE && v < HBASE + NOBJ) {
        Obj *o = hget(v);
        if (o && o->kind == K_STR) return o->ptr;
        if (o && o->kind == K_PTR) { void *r = o->ptr; obj_free(o); return r; }
        return NULL;
    }
    return p;
}

/* ---------------- text ---------------- */
/* UTF-8 to UTF-16. limit counts Shift_JIS bytes (the program's byte counts); < 0 means no limit. */
static int to16(const char *s, int limit, WCHAR *out, int max) {
    int n = 0, sj = 0;
    for (const unsigned char *p = (const unsigned char *)s; p && *p && n < max - 2; ) {
        unsigned c = *p++;
        if (c >= 0xF0 && p[0] && p[1] && p[2]) { c = ((c & 7) << 18) | ((p[0] & 0x3F) << 12) | ((p[1] & 0x3F) << 6) | (p[2] & 0x3F); p += 3; }
        else if (c >= 0xE0 && p[0] && p[1]) { c = ((c & 0x0F) << 12) | ((p[0] & 0x3F) << 6) | (p[1] & 0x3F); p += 2; }
        else if (c >= 0xC0 && p[0]) { c = ((c & 0x1F) << 6) | (p[0] & 0x3F); p += 1; }
        sj += (c < 0x80 || (c >= 0xFF61 && c <= 0xFF9F)) ? 1 : 2;
        if (limit >= 0 && sj > limit) break;
        if (c >= 0x10000) { c -= 0x10000; out[n++] = 0xD800 | (c >> 10); c = 0xDC00 | (c & 0x3FF); }
        out[n++] = (WCHAR)c;
    }
    out[n] = 0;
    return n;
}
static WCHAR *path16(const char *s) {          /* a file path, with Windows separators turned round */
    size_t n = s ? strlen(s) : 0; WCHAR *w = calloc(n + 2, sizeof(WCHAR));
    to16(s ? s : "", -1, w, (int)n + 2);
    for (WCHAR *p = w; *p; p++) if (*p == '\\') *p = '/';
    return w;
}
static char *unix_path(const char *s) {
    char *p = strdup(s ? s : ""); for (char *q = p; *q; q++) if (*q == '\\') *q = '/';
    return p;
}

/* ---------------- pictures ---------------- */
static const GUID PAGE_DIM = {0x7462dc86, 0x6180, 0x4c7e, {0x8e, 0x3f, 0xee, 0x73, 0x33, 0xa7, 0xa4, 0x83}};
static const GUID JPEG_CLSID = {0x557cf401, 0x1a04, 0x11d3, {0x9a, 0x73, 0x00, 0x00, 0xf8, 0x1e, 0xf3, 0x2e}};
static const GUID QUALITY = {0x1d5be4b5, 0xfa4a, 0x452d, {0x9c, 0xdd, 0x5d, 0xb3, 0x51, 0x05, 0xe7, 0xeb}};

static GpImage *load(const char *file) {
    gdip_up();
    WCHAR *w = path16(file); GpImage *img = NULL;
    if (GdipLoadImageFromFile(w, &img)) img = NULL;
    free(w);
    return img;
}
static int image_size(const char *file, int *w, int *h) {
    GpImage *img = load(file); unsigned uw = 0, uh = 0;
    if (img) { GdipGetImageWidth(img, &uw); GdipGetImageHeight(img, &uh); GdipDisposeImage(img); }
    if (w) *w = (int)uw; if (h) *h = (int)uh;
    return img ? 0 : -1;
}
static int orientation(GpImage *img) {
    unsigned size = 0; int o = 1;
    if (GdipGetPropertyItemSize(img, 0x0112, &size) || size < sizeof(PropertyItem)) return 1;
    PropertyItem *p = malloc(size);
    if (!GdipGetPropertyItem(img, 0x0112, size, p) && p->value && p->length >= 2) o = *(uint16_t *)p->value;
    free(p);
    return o;
}
static int bpp_of(GpImage *img) {
    int f = 0; GdipGetImagePixelFormat(img, &f); return (f >> 8) & 0xFF;
}
/* a bitmap handle holding a 24-bit copy of img, scaled by s */
static int bitmap_from(GpImage *img, double s) {
    unsigned w, h; GdipGetImageWidth(img, &w); GdipGetImageHeight(img, &h);
    int nw = (int)(w * s + 0.5), nh = (int)(h * s + 0.5); GpImage *b = NULL;
    if (nw < 1) nw = 1; if (nh < 1) nh = 1;
    GpGraphics *g;
    if (GdipCreateBitmapFromScan0(nw, nh, 0, PF24RGB, NULL, &b)) return 0;
    GdipGetImageGraphicsContext(b, &g); GdipSetInterpolationMode(g, s == 1.0 ? 5 : 7);
    GdipDrawImageRectRectI(g, img, 0, 0, nw, nh, 0, 0, w, h, 2, NULL, NULL, NULL);
    GdipDeleteGraphics(g);
    int hb = hnew(K_BITMAP, b);
    Obj *o = hget(hb); o->w = nw; o->h = nh; o->bpp = 24;
    return hb;
}

/* ---- albumjpegNET1.dll ---- */
/* 0 on success. A picture larger than PicW x PicH comes back reduced to the smallest size that still
   covers that box; bW/bH are the picture's own size, Orientation its EXIF orientation (1 if none). */
int JPEGGetPicture(const char *file, int *hBitmap, int PicW, int PicH, int flags, int *bW, int *bH, int *bitCount, int *Orientation) {
    (void)flags;
    GpImage *img = load(file); if (!img) { *hBitmap = 0; return -1; }
    unsigned w, h; GdipGetImageWidth(img, &w); GdipGetImageHeight(img, &h);
    double s = 1.0;
    if (PicW > 0 && PicH > 0) { s = fmax((double)PicW / w, (double)PicH / h); if (s > 1.0) s = 1.0; }
    *hBitmap = bitmap_from(img, s);
    *bW = (int)w; *bH = (int)h; *bitCount = 24; *Orientation = orientation(img);
    GdipDisposeImage(img);
    return *hBitmap ? 0 : -1;
}
int GetPicSizeInfo(const char *file, int *w, int *h) { return image_size(file, w, h); }
int GetBitmapSize(const char *file, int *w, int *h) { return image_size(file, w, h); }
int GetOrientation(const char *file, int *o) {
    GpImage *img = load(file); if (!img) return -1;
    *o = orientation(img); GdipDisposeImage(img);
    return 0;
}
/* saves a bitmap handle as JPEG at Quality (0-100) and ResX dpi; 0 on success */
int SaveJpeg(const char *file, int hBitmap, int ResX, int Quality, int SubSampling) {
    (void)SubSampling;
    Obj *b = hkind(hBitmap, K_BITMAP); if (!b || !b->ptr) return -1;
    dib_sync(b);
    if (ResX > 0) GdipBitmapSetResolution(b->ptr, (float)ResX, (float)ResX);
    unsigned q = (unsigned)Quality;
    EncoderParameters ep = {1, {{QUALITY, 1, 4, &q}}};
    WCHAR *w = path16(file); GpStatus st = GdipSaveImageToFile(b->ptr, w, &JPEG_CLSID, &ep); free(w);
    if (st) return -1;
    /* libgdiplus leaves the JFIF density at 1:1; it is set to ResX dots per inch */
    char *p = unix_path(file); FILE *f = fopen(p, "r+b"); unsigned char hd[18];
    if (f && ResX > 0 && fread(hd, 1, 18, f) == 18 && hd[2] == 0xFF && hd[3] == 0xE0 && !memcmp(hd + 6, "JFIF", 5)) {
        unsigned char den[5] = {1, ResX >> 8, ResX & 0xFF, ResX >> 8, ResX & 0xFF};
        fseek(f, 13, SEEK_SET); fwrite(den, 1, 5, f);
    }
    if (f) fclose(f);
    free(p); return 0;
}
/* the catalog cache (Catalog.phm) is the maker's own format: no catalog is ever readable here, so the
   program makes its thumbnails from the pictures */
int GetCatalogThumbInfo(const char *file, int *num, int *w, int *h) { (void)file; *num = *w = *h = 0; return 0; }
int ReadOpenAlbumCatalogFile(const char *file, const char *folder) { (void)file; (void)folder; return 0; }
int GetAlbumCatalogThumbNail(const char *file, int *hBitmap, int *w, int *h) { (void)file; (void)w; (void)h; *hBitmap = 0; return 0; }
int CatalogFileUnMap(void) { return 1; }
/* the address of a VB Integer, as a small number that the registry stand-in takes back */
int PointerOfInteger(int *p) { return hnew(K_PTR, p); }

/* ---- albumpng.dll ---- */
typedef struct { int width, height; } PictureInfo;     /* leading fields of cDrawPicture.PictureInfo */
int GetPNGInfo(const char *file, int offset, int mode, PictureInfo *info) {
    (void)offset; (void)mode; return image_size(file, &info->width, &info->height);
}
int GetGIFSize(const char *file, int *w, int *h) { return image_size(file, w, h); }

/* ---- albumtif.dll ---- */
/* page -1 is the first page */
int MakeTiffhBitmap(const char *file, int *hBitmap, int page, int *w, int *h, int *bitCount, int flags) {
    (void)flags; unsigned n = 1;
    GpImage *img = load(file); *hBitmap = 0; if (!img) return -1;
    GdipImageGetFrameCount(img, &PAGE_DIM, &n);
    if (page < 0) page = 0;
    if ((unsigned)page >= n || GdipImageSelectActiveFrame(img, &PAGE_DIM, page)) { GdipDisposeImage(img); return -1; }
    *hBitmap = bitmap_from(img, 1.0);
    Obj *o = hget(*hBitmap); if (o) { *w = o->w; *h = o->h; } *bitCount = bpp_of(img);
    GdipDisposeImage(img);
    return *hBitmap ? 0 : -1;
}
int GetTiffPicInfo(const char *file, PictureInfo *info, int page) {
    unsigned n = 1, w = 0, h = 0; GpImage *img = load(file); info->width = info->height = 0;
    if (!img) return -1;
    GdipImageGetFrameCount(img, &PAGE_DIM, &n);
    if (page < 0) page = 0;
    if ((unsigned)page < n && !GdipImageSelectActiveFrame(img, &PAGE_DIM, page)) { GdipGetImageWidth(img, &w); GdipGetImageHeight(img, &h); }
    info->width = (int)w; info->height = (int)h;
    GdipDisposeImage(img);
    return w ? 0 : -1;
}
/* flips change the bitmap in place; rotations return a new handle (0 on failure) */
static int turn(int hBitmap, int type, int copy, int *w, int *h) {
    Obj *b = hkind(hBitmap, K_BITMAP); if (!b || !b->ptr) return 0;
    dib_sync(b);
    GpImage *img = b->ptr;
    if (copy && GdipCloneImage(b->ptr, &img)) return 0;
    if (GdipImageRotateFlip(img, type)) { if (copy) GdipDisposeImage(img); return 0; }
    unsigned uw, uh; GdipGetImageWidth(img, &uw); GdipGetImageHeight(img, &uh);
    *w = (int)uw; *h = (int)uh;
    if (!copy) { free(b->bits); b->bits = NULL; b->w = *w; b->h = *h; return 1; }
    int nh = hnew(K_BITMAP, img); Obj *o = hget(nh); o->w = *w; o->h = *h; o->bpp = b->bpp;
    return nh;
}
int FlipHorizontal(int hBitmap, int *w, int *h) { return turn(hBitmap, 4, 0, w, h); }
int FlipVertical(int hBitmap, int *w, int *h) { return turn(hBitmap, 6, 0, w, h); }
int Rotate90(int hBitmap, int *w, int *h) { return turn(hBitmap, 1, 1, w, h); }
int Rotate180(int hBitmap, int *w, int *h) { return turn(hBitmap, 2, 1, w, h); }
/* clockwise; right angles only */
int RotateAnyAngle(int hBitmap, float angle, int *w, int *h) {
    int a = ((int)lroundf(angle) % 360 + 360) % 360;
    if (a % 90) return 0;
    return turn(hBitmap, a / 90, 1, w, h);
}
/* copies height rows of top-down source lines into bottom-up DIB rows */
int CopyMemoryUpSideDown(int lpDest, void *lpSrc, int lengthDest, int lengthSrc, int height) {
    unsigned char *d = resolve((void *)(intptr_t)lpDest); const unsigned char *s = lpSrc;
    if (!d || !s) return 0;
    int n = lengthDest < lengthSrc ? lengthDest : lengthSrc;
    for (int y = 0; y < height; y++) memcpy(d + (size_t)(height - 1 - y) * lengthDest, s + (size_t)y * lengthSrc, n);
    return 1;
}
/* bit count and palette of a bitmap handle; the palette handle is 0 here (GDI+ keeps the colours) */
int GetBppPallet(int hBitmap, int *bitCount, int *FlagColor, int *lpPallet) {
    Obj *b = hkind(hBitmap, K_BITMAP); *lpPallet = 0; if (!b) return 0;
    *bitCount = b->bpp; *FlagColor = -1;
    return 1;
}
int FreePallet(int lpPallet) { (void)lpPallet; return 1; }
int IsPointInPolygon(const POINT *pt, int n, const POINT *p) {
    int in = 0;
    for (int i = 0, j = n - 1; i < n; j = i++)
        if ((p[i].y > pt->y) != (p[j].y > pt->y) &&
            pt->x < (double)(p[j].x - p[i].x) * (pt->y - p[i].y) / (p[j].y - p[i].y) + p[i].x) in = !in;
    return in;
}

/* ---------------- DIB sections ---------------- */
/* the program writes DIB bits through the shim (CopyMemory, CopyMemoryUpSideDown, SetDIBColorTable);
   they are turned into the GDI+ bitmap the next time the bitmap is used */
static void dib_sync(Obj *b) {
    if (!b->dirty || !b->bits || !b->ptr) return;
    b->dirty = 0;
    BitmapData d; GpRect r = {0, 0, b->w, b->h};
    if (GdipBitmapLockBits(b->ptr, &r, 2, PF32ARGB, &d)) return;
    for (int y = 0; y < b->h; y++) {
        const unsigned char *s = b->bits + (size_t)(b->topdown ? y : b->h - 1 - y) * b->stride;
        uint32_t *o = (uint32_t *)((char *)d.Scan0 + (size_t)y * d.Stride);
        for (int x = 0; x < b->w; x++) {
            uint32_t c = 0; unsigned v;
            switch (b->bpp) {
            case 32: case 24: { const unsigned char *q = s + x * (b->bpp / 8); c = q[2] << 16 | q[1] << 8 | q[0]; break; }
            case 16: v = s[2 * x] | s[2 * x + 1] << 8; c = ((v >> 10 & 31) * 255 / 31) << 16 | ((v >> 5 & 31) * 255 / 31) << 8 | (v & 31) * 255 / 31; break;
            case 8: c = b->pal[s[x]]; break;
            case 4: c = b->pal[(s[x / 2] >> (x & 1 ? 0 : 4)) & 15]; break;
            case 1: c = b->pal[(s[x / 8] >> (7 - x % 8)) & 1]; break;
            }
            o[x] = 0xFF000000u | c;
        }
    }
    GdipBitmapUnlockBits(b->ptr, &d);
}
typedef struct { int size, width, height; short planes, bitcount; int compression, sizeimage, xppm, yppm, clrused, clrimportant; } BITMAPINFOHEADER;
int CreateDIBSection(int hdc, const BITMAPINFOHEADER *bi, int usage, int *bits, int hSection, int offset) {
    (void)hdc; (void)hSection; (void)offset; gdip_up(); stock_init();
    if (bits) *bits = 0;
    int w = bi->width, h = bi->height < 0 ? -bi->height : bi->height, bpp = bi->bitcount;
    if (w <= 0 || h <= 0 || !(bpp == 1 || bpp == 4 || bpp == 8 || bpp == 16 || bpp == 24 || bpp == 32)) return 0;
    GpImage *img = NULL;
    if (GdipCreateBitmapFromScan0(w, h, 0, bpp == 32 ? PF32RGB : PF24RGB, NULL, &img)) return 0;
    int hb = hnew(K_BITMAP, img); Obj *b = hget(hb);
    b->w = w; b->h = h; b->bpp = bpp; b->topdown = bi->height < 0;
    b->stride = ((w * bpp + 31) / 32) * 4;
    b->bits = calloc((size_t)b->stride, h);
    b->pal = calloc(256, 4);
    const unsigned char *q = (const unsigned char *)bi + bi->size;
    int n = bi->clrused ? bi->clrused : (bpp <= 8 ? 1 << bpp : 0);
    for (int i = 0; i < n && i < 256 && bpp <= 8; i++)
        b->pal[i] = usage == 0 ? (uint32_t)(q[4 * i + 2] << 16 | q[4 * i + 1] << 8 | q[4 * i]) : (uint32_t)(i * 255 / (n > 1 ? n - 1 : 1)) * 0x010101u;
    if (bi->xppm > 0) GdipBitmapSetResolution(img, bi->xppm * 0.0254f, (bi->yppm > 0 ? bi->yppm : bi->xppm) * 0.0254f);
    if (bits) *bits = BBASE + (hb - HBASE);
    return hb;
}

/* ---------------- DCs ---------------- */
static GpImage *scratch_img; static GpGraphics *scratch_g;
static GpGraphics *scratch(void) {      /* for measuring text on a DC without a surface */
    gdip_up();
    if (!scratch_g && !GdipCreateBitmapFromScan0(1, 1, 0, PF32ARGB, NULL, &scratch_img)) GdipGetImageGraphicsContext(scratch_img, &scratch_g);
    return scratch_g;
}
static void dc_defaults(Obj *d) {
    stock_init();
    d->pen = STOCK(7); d->brush = STOCK(0); d->font = STOCK(13); d->bitmap = STOCK_BITMAP;
    d->bkmode = 2; d->stretchmode = 1; d->polyfill = 1;
}
static Obj *new_dc(int kind, void *g) { int h = hnew(kind, g); Obj *d = hget(h); if (d) dc_defaults(d); return d; }
/* A Graphics whose HDC is out (Graphics.GetHdc) refuses to draw; it is released for the call and taken
   again afterwards, as .NET still holds the HDC. */
static GpGraphics *dc_begin(Obj *d) {
    if (d->kind == K_GDC) { GpStatus (*rel)(void *, void *) = real("GdipReleaseDC"); d->index = rel(d->ptr, d->ptr) == 0; return d->ptr; }
    if (d->kind == K_MEMDC) {
        Obj *b = hkind(d->bitmap, K_BITMAP);
        if (b && b->dirty) { if (d->ptr) GdipDeleteGraphics(d->ptr); d->ptr = NULL; dib_sync(b); }
        if (!d->ptr && b && b->ptr) GdipGetImageGraphicsContext(b->ptr, (GpGraphics **)&d->ptr);
        return d->ptr;
    }
    return NULL;
}
/* the drawing is flushed first: a double-buffered control copies its X pixmap to the window at once */
static void dc_end(Obj *d) {
    if (d->kind == K_GDC && d->index) {
        void *again; GpStatus (*get)(void *, void **) = real("GdipGetDC");
        GdipFlush(d->ptr, 1); get(d->ptr, &again); d->index = 0;
    }
}
static uint32_t argb(int c) { return 0xFF000000u | (c & 0xFF) << 16 | (c & 0xFF00) | (c >> 16 & 0xFF); }
static GpPen *pen_of(Obj *d) {
    Obj *p = hkind(d->pen, K_PEN); if (!p || p->style == 5) return NULL;
    if (!p->cache) {
        GdipCreatePen1(argb(p->color), (float)(p->width > 0 ? p->width : 1), 2, (GpPen **)&p->cache);
        if (p->style >= 1 && p->style <= 4) GdipSetPenDashStyle(p->cache, p->style);
    }
    return p->cache;
}
static GpBrush *brush_obj(Obj *p) {
    if (!p || p->kind != K_BRUSH || p->style == 1) return NULL;
    if (!p->cache) {
        if (p->style == 2) GdipCreateHatchBrush(p->hatch, argb(p->color), 0, (GpBrush **)&p->cache);
        else GdipCreateSolidFill(argb(p->color), (GpBrush **)&p->cache);
    }
    return p->cache;
}
static GpFont *font_of(Obj *d) {
    Obj *f = hkind(d->font, K_FONT); if (!f) return NULL;
    if (!f->cache) {
        GpFontFamily *fam = NULL; gdip_up();
        if (f->text && *f->text) { WCHAR w[64]; to16(f->text, -1, w, 64); if (GdipCreateFontFamilyFromName(w, NULL, &fam)) fam = NULL; }
        if (!fam) GdipGetGenericFontFamilySansSerif(&fam);
        int style = (f->weight >= 600 ? 1 : 0) | (f->italic ? 2 : 0) | (f->underline ? 4 : 0);
        float em = (float)abs(f->h ? f->h : 16);
        GdipCreateFont(fam, em, style, 2, (GpFont **)&f->cache);
        f->cache2 = fam;
    }
    return f->cache;
}

int CreateCompatibleDC(int hdc) { (void)hdc; gdip_up(); Obj *d = new_dc(K_MEMDC, NULL); return d ? hof(d) : 0; }
int DeleteDC(int hdc) {
    Obj *d = dcget(hdc), *b; if (!d || d->kind == K_GDC) return 0;
    if (d->kind == K_MEMDC && d->ptr) GdipDeleteGraphics(d->ptr);
    if ((b = hkind(d->bitmap, K_BITMAP))) b->sel--;
    obj_free(d); return 1;
}
int SelectObject(int hdc, int h) {
    Obj *d = dcget(hdc), *o = hget(h); int old = 0; if (!d || !o) return 0;
    switch (o->kind) {
    case K_PEN: old = d->pen; d->pen = h; break;
    case K_BRUSH: old = d->brush; d->brush = h; break;
    case K_FONT: old = d->font; d->font = h; break;
    case K_BITMAP:
        if (d->kind != K_MEMDC) return 0;
        if (d->ptr) GdipDeleteGraphics(d->ptr);
        Obj *ob = hkind(d->bitmap, K_BITMAP); if (ob) ob->sel--;
        o->sel++; d->ptr = NULL; old = d->bitmap; d->bitmap = h; break;
    default: return 0;
    }
    return old;
}
int DeleteObject(int h) {
    Obj *o = hget(h); if (!o || is_dc(o)) return 0;
    if (o->kind == K_BITMAP && o->sel > 0) return 0;     /* a bitmap still selected into a DC is not deleted */
    obj_free(o); return 1;
}
int GetStockObject(int i) { stock_init(); return (i >= 0 && i < 19 && T[i + 1].kind) ? STOCK(i) : 0; }
int CreatePen(int style, int width, int color) { int h = hnew(K_PEN, NULL); Obj *o = hget(h); if (o) { o->style = style; o->width = width; o->color = color; } return h; }
int CreateSolidBrush(int color) { int h = hnew(K_BRUSH, NULL); Obj *o = hget(h); if (o) o->color = color; return h; }
int CreateFontA(int h, int w, int esc, int orient, int weight, int italic, int underline, int strike, int charset,
                int outp, int clip, int quality, int pitch, const char *face) {
    (void)w; (void)orient; (void)strike; (void)charset; (void)outp; (void)clip; (void)quality; (void)pitch;
    int hf = hnew(K_FONT, NULL); Obj *o = hget(hf); if (!o) return 0;
    o->h = h; o->esc = esc; o->weight = weight; o->italic = italic; o->underline = underline; o->text = strdup(face ? face : "");
    return hf;
}
typedef struct { int type, width, height, widthBytes; short planes, bpp; int bits; } BITMAP32;
int GetObjectA(int h, int cb, void *out) {
    Obj *b = hkind(h, K_BITMAP); if (!b || !out) return 0;
    if (b->ptr && !b->w) { unsigned w, hh; GdipGetImageWidth(b->ptr, &w); GdipGetImageHeight(b->ptr, &hh); b->w = w; b->h = hh; b->bpp = bpp_of(b->ptr); }
    BITMAP32 r = {0, b->w, b->h, ((b->w * b->bpp + 31) / 32) * 4, 1, (short)b->bpp, b->bits ? BBASE + (h - HBASE) : 0};
    int n = cb < (int)sizeof r ? cb : (int)sizeof r;
    memcpy(out, &r, n); return n;
}
static void screen(int *w, int *h);
/* a 96 dpi screen */
int GetDeviceCaps(int hdc, int i) {
    int w, h; (void)hdc; screen(&w, &h);
    switch (i) { case 4: return (int)lround(w * 25.4 / 96); case 6: return (int)lround(h * 25.4 / 96); case 8: return w; case 10: return h; case 88: case 90: return 96; }
    return 0;
}
int SetStretchBltMode(int hdc, int m) { Obj *d = dcget(hdc); if (!d) return 0; int o = d->stretchmode; d->stretchmode = m; return o; }
int SetBkMode(int hdc, int m) { Obj *d = dcget(hdc); if (!d) return 0; int o = d->bkmode; d->bkmode = m; return o; }
int SetTextColor(int hdc, int c) { Obj *d = dcget(hdc); if (!d) return -1; int o = d->textcolor; d->textcolor = c; return o; }
int SetPolyFillMode(int hdc, int m) { Obj *d = dcget(hdc); if (!d) return 0; int o = d->polyfill; d->polyfill = m; return o; }
int SetMapMode(int hdc, int m) { (void)m; return dcget(hdc) ? 1 : 0; }            /* MM_TEXT is all the program uses */
int SetROP2(int hdc, int m) { (void)m; return dcget(hdc) ? 13 : 0; }               /* pens always copy */
int SetBrushOrgEx(int hdc, int x, int y, void *old) { (void)x; (void)y; (void)old; return dcget(hdc) ? 1 : 0; }

/* blit from the bitmap selected into a memory DC */
int StretchBlt(int hdc, int x, int y, int w, int h, int hsrc, int sx, int sy, int sw, int sh, int rop) {
    Obj *d = dcget(hdc), *s = dcget(hsrc); if (!d || !s || s->kind != K_MEMDC) return 0;
    Obj *b = hkind(s->bitmap, K_BITMAP); if (!b || !b->ptr) return 0;
    dib_sync(b);
    GpGraphics *g = dc_begin(d); if (!g) { dc_end(d); return 0; }
    GdipSetInterpolationMode(g, (w == sw && h == sh) || d->stretchmode != 4 ? 5 : 7);
    if (rop == 0xCC0020) GdipSetCompositingMode(g, 1);
    GpStatus st = GdipDrawImageRectRectI(g, b->ptr, x, y, w, h, sx, sy, sw, sh, 2, NULL, NULL, NULL);
    GdipSetCompositingMode(g, 0);
    dc_end(d);
    return st == 0;
}
int BitBlt(int hdc, int x, int y, int w, int h, int hsrc, int sx, int sy, int rop) { return StretchBlt(hdc, x, y, w, h, hsrc, sx, sy, w, h, rop); }
static int fill(int hdc, int x, int y, int w, int h, GpBrush *br) {
    Obj *d = dcget(hdc); if (!d || !br) return 0;
    GpGraphics *g = dc_begin(d); GpStatus st = g ? GdipFillRectangleI(g, br, x, y, w, h) : 1; dc_end(d);
    return st == 0;
}
int PatBlt(int hdc, int x, int y, int w, int h, int rop) {
    Obj *d = dcget(hdc); if (!d) return 0;
    if (rop == 0xFF0062) return fill(hdc, x, y, w, h, brush_obj(&T[1]));    /* WHITENESS */
    if (rop == 0x000042) return fill(hdc, x, y, w, h, brush_obj(&T[5]));    /* BLACKNESS */
    if (rop == 0xF00021) return fill(hdc, x, y, w, h, brush_obj(hget(d->brush)));   /* PATCOPY */
    return 0;
}
int FillRect(int hdc, const RECT *r, int hbr) { return fill(hdc, r->left, r->top, r->right - r->left, r->bottom - r->top, brush_obj(hget(hbr))); }
int SetDIBColorTable(int hdc, int start, int n, const unsigned char *q) {
    Obj *d = dcget(hdc); Obj *b = d ? hkind(d->bitmap, K_BITMAP) : NULL; if (!b || !b->pal) return 0;
    for (int i = 0; i < n && start + i < 256; i++) b->pal[start + i] = q[4 * i + 2] << 16 | q[4 * i + 1] << 8 | q[4 * i];
    b->dirty = 1; return n;
}

/* shapes: the brush fills, the pen outlines; right and bottom edges are excluded as in GDI */
enum { S_RECT, S_ELLIPSE };
static int shape(int hdc, int kind, int l, int t, int r, int b) {
    Obj *d = dcget(hdc); if (!d) return 0;
    GpGraphics *g = dc_begin(d); if (!g) { dc_end(d); return 0; }
    GpBrush *br = brush_obj(hget(d->brush)); GpPen *p = pen_of(d);
    if (l > r) { int k = l; l = r; r = k; } if (t > b) { int k = t; t = b; b = k; }
    if (kind == S_RECT) { if (br) GdipFillRectangleI(g, br, l, t, r - l, b - t); if (p) GdipDrawRectangleI(g, p, l, t, r - l - 1, b - t - 1); }
    else { if (br) GdipFillEllipseI(g, br, l, t, r - l, b - t); if (p) GdipDrawEllipseI(g, p, l, t, r - l - 1, b - t - 1); }
    dc_end(d); return 1;
}
int Rectangle(int hdc, int l, int t, int r, int b) { return shape(hdc, S_RECT, l, t, r, b); }
int Ellipse(int hdc, int l, int t, int r, int b) { return shape(hdc, S_ELLIPSE, l, t, r, b); }
/* counter-clockwise from the radial through (xs,ys) to the radial through (xe,ye) */
int Arc(int hdc, int l, int t, int r, int b, int xs, int ys, int xe, int ye) {
    Obj *d = dcget(hdc); if (!d) return 0;
    double cx = (l + r) / 2.0, cy = (t + b) / 2.0;
    double a1 = atan2(ys - cy, xs - cx) * 180 / M_PI, a2 = atan2(ye - cy, xe - cx) * 180 / M_PI;
    double sweep = fmod(a1 - a2 + 720, 360); if (sweep == 0) sweep = 360;
    GpGraphics *g = dc_begin(d); GpPen *p = pen_of(d);
    if (g && p) GdipDrawArcI(g, p, l, t, r - l, b - t, (float)a1, (float)-sweep);
    dc_end(d); return g != NULL;
}
int MoveToEx(int hdc, int x, int y, POINT *old) {
    Obj *d = dcget(hdc); if (!d) return 0;
    if (old) { old->x = d->cx; old->y = d->cy; }
    d->cx = x; d->cy = y; return 1;
}
int LineTo(int hdc, int x, int y) {
    Obj *d = dcget(hdc); if (!d) return 0;
    GpGraphics *g = dc_begin(d); GpPen *p = pen_of(d);
    if (g && p) GdipDrawLineI(g, p, d->cx, d->cy, x, y);
    dc_end(d); d->cx = x; d->cy = y; return 1;
}
int Polygon(int hdc, const POINT *pts, int n) {
    Obj *d = dcget(hdc); if (!d || n < 2) return 0;
    GpGraphics *g = dc_begin(d); GpBrush *br = brush_obj(hget(d->brush)); GpPen *p = pen_of(d);
    if (g && br) GdipFillPolygonI(g, br, pts, n, d->polyfill == 2 ? 1 : 0);
    if (g && p) GdipDrawPolygonI(g, p, pts, n);
    dc_end(d); return g != NULL;
}
int Polyline(int hdc, const POINT *pts, int n) {
    Obj *d = dcget(hdc); if (!d || n < 2) return 0;
    GpGraphics *g = dc_begin(d); GpPen *p = pen_of(d);
    if (g && p) GdipDrawLinesI(g, p, pts, n);
    dc_end(d); return g != NULL;
}
static int clip(int hdc, int l, int t, int r, int b, int mode) {
    Obj *d = dcget(hdc); if (!d) return 0;
    GpGraphics *g = dc_begin(d);
    if (g) { if (mode < 0) GdipResetClip(g); else GdipSetClipRectI(g, l, t, r - l, b - t, mode); }
    dc_end(d); return 2;   /* SIMPLEREGION */
}
int ExcludeClipRect(int hdc, int l, int t, int r, int b) { return clip(hdc, l, t, r, b, 4); }
int IntersectClipRect(int hdc, int l, int t, int r, int b) { return clip(hdc, l, t, r, b, 1); }
int SelectClipRgn(int hdc, int rgn) { (void)rgn; return clip(hdc, 0, 0, 0, 0, -1); }   /* the program passes 0 only */

/* Flood fill needs the pixels: a libgdiplus Graphics keeps its cairo context right after the backend
   field, and a bitmap's cairo target is an image surface. */
static void *cairo(const char *n) { return dlsym(RTLD_DEFAULT, n); }
int ExtFloodFill(int hdc, int x, int y, int color, int type) {
    Obj *d = dcget(hdc); if (!d) return 0;
    GpGraphics *g = dc_begin(d); int done = 0;
    void *(*target)(void *) = cairo("cairo_get_target");
    if (g && target) {
        void *cr = ((void **)g)[1], *s = target(cr);
        int (*stype)(void *) = cairo("cairo_surface_get_type");
        if (s && stype(s) == 0) {      /* CAIRO_SURFACE_TYPE_IMAGE */
            void (*flush)(void *) = cairo("cairo_surface_flush"), (*dirty)(void *) = cairo("cairo_surface_mark_dirty");
            unsigned char *(*data)(void *) = cairo("cairo_image_surface_get_data");
            int (*W)(void *) = cairo("cairo_image_surface_get_width"), (*H)(void *) = cairo("cairo_image_surface_get_height"), (*S)(void *) = cairo("cairo_image_surface_get_stride");
            flush(s);
            unsigned char *px = data(s); int w = W(s), h = H(s), st = S(s);
            Obj *br = hget(d->brush);
            if (px && x >= 0 && y >= 0 && x < w && y < h && br && br->kind == K_BRUSH && br->style != 1) {
                uint32_t rgb = argb(color) & 0xFFFFFF, fillc = argb(br->color);
#define PX(X, Y) (*(uint32_t *)(px + (size_t)(Y) * st + (size_t)(X) * 4))
                uint32_t seed = PX(x, y) & 0xFFFFFF;
                /* FLOODFILLBORDER (0) fills up to the colour; FLOODFILLSURFACE (1) fills the colour */
#define INSIDE(X, Y) (((PX(X, Y) & 0xFFFFFF) != (fillc & 0xFFFFFF)) && (type ? (PX(X, Y) & 0xFFFFFF) == rgb : (PX(X, Y) & 0xFFFFFF) != rgb))
                if (type ? seed == rgb : seed != rgb) {
                    int cap = w * h + 1, n = 0; int *stk = malloc(sizeof(int) * 2 * cap);
                    stk[n++] = x; stk[n++] = y;
                    while (n) {
                        int cy = stk[--n], cx = stk[--n], lx = cx, rx = cx;
                        if (!INSIDE(cx, cy)) continue;
                        while (lx > 0 && INSIDE(lx - 1, cy)) lx--;
                        while (rx < w - 1 && INSIDE(rx + 1, cy)) rx++;
                        for (int i = lx; i <= rx; i++) PX(i, cy) = fillc;
                        for (int i = lx; i <= rx; i++) {
                            if (cy > 0 && INSIDE(i, cy - 1) && n < 2 * cap - 4) { stk[n++] = i; stk[n++] = cy - 1; }
                            if (cy < h - 1 && INSIDE(i, cy + 1) && n < 2 * cap - 4) { stk[n++] = i; stk[n++] = cy + 1; }
                        }
                    }
                    free(stk); done = 1;
                }
                dirty(s);
            }
        }
    }
    dc_end(d); return done;
}

/* ---- text ---- */
/* draws or measures; returns the text height and the bounds in *out */
static int text(Obj *d, const WCHAR *w, int n, RECT *r, unsigned fmt, int draw, RectF *out) {
    GpGraphics *g = draw ? dc_begin(d) : NULL, *mg = g ? g : scratch();
    GpFont *f = font_of(d); Obj *fo = hkind(d->font, K_FONT);
    GpStringFormat *typo, *sf; RectF lay = {0, 0, 0, 0}, bound = {0, 0, 0, 0};
    if (!mg || !f) { if (draw) dc_end(d); return 0; }
    GdipStringFormatGetGenericTypographic(&typo); GdipCloneStringFormat(typo, &sf);
    GdipSetStringFormatFlags(sf, 0x800 | 0x4000 | ((fmt & 0x10) && !(fmt & 0x20) ? 0 : 0x1000));
    GdipSetStringFormatAlign(sf, fmt & 1 ? 1 : fmt & 2 ? 2 : 0);
    if (fmt & 0x10) lay.Width = (float)(r->right - r->left);
    GdipMeasureString(mg, w, n, f, &lay, sf, &bound, NULL, NULL);
    int height = (int)ceilf(bound.Height);
    if (draw && g) {
        RectF at = {(float)r->left, (float)r->top, (float)(r->right - r->left), (float)(r->bottom - r->top)};
        if ((fmt & 0x20) && (fmt & 4)) at.Y += (at.Height - bound.Height) / 2;
        else if ((fmt & 0x20) && (fmt & 8)) at.Y += at.Height - bound.Height;
        if (fmt & 0x100 || at.Width <= 0) at.Width = 0;
        if (fmt & 0x100 || at.Height <= 0) at.Height = 0;
        GpBrush *tb; GdipCreateSolidFill(argb(d->textcolor), &tb);
        if (fo && fo->esc) {
            GdipTranslateWorldTransform(g, at.X, at.Y, 0); GdipRotateWorldTransform(g, -fo->esc / 10.0f, 0);
            at.X = at.Y = 0;
        }
        if (d->bkmode == 2) { GpBrush *bk; GdipCreateSolidFill(0xFFFFFFFF, &bk); GdipFillRectangleI(g, bk, (int)at.X, (int)at.Y, (int)ceilf(bound.Width), height); GdipDeleteBrush(bk); }
        GdipDrawString(g, w, n, f, &at, sf, tb);
        if (fo && fo->esc) GdipResetWorldTransform(g);
        GdipDeleteBrush(tb);
    }
    if (draw) dc_end(d);
    GdipDeleteStringFormat(sf); GdipDeleteStringFormat(typo);
    if (out) *out = bound;
    return height;
}
/* n counts Shift_JIS bytes (-1: the whole string) */
int DrawTextExA(int hdc, const char *s, int n, RECT *r, unsigned fmt, void *params) {
    (void)params; Obj *d = dcget(hdc); if (!d || !s || !r) return 0;
    size_t len = strlen(s) + 2; WCHAR *w = malloc(len * sizeof(WCHAR)); int wl = to16(s, n, w, (int)len);
    RectF b;
    int h = text(d, w, wl, r, fmt, !(fmt & 0x400), &b);
    if (fmt & 0x400) {                                  /* DT_CALCRECT */
        if (!(fmt & 0x10) || b.Width < r->right - r->left) r->right = r->left + (int)ceilf(b.Width);
        r->bottom = r->top + h;
    }
    free(w); return h;
}
int TextOutW(int hdc, int x, int y, const WCHAR *s, int n) {
    Obj *d = dcget(hdc); if (!d || !s) return 0;
    int wl = 0; while (s[wl]) wl++;
    if (n < 0 || n > wl) n = wl;
    RECT r = {x, y, x, y};
    text(d, s, n, &r, 0x100, 1, NULL); return 1;
}
typedef struct { int cx, cy; } SIZE;
int GetTextExtentPoint32A(int hdc, const char *s, int n, SIZE *sz) {
    Obj *d = dcget(hdc); if (!d || !s || !sz) return 0;
    size_t len = strlen(s) + 2; WCHAR *w = malloc(len * sizeof(WCHAR)); int wl = to16(s, n, w, (int)len);
    RECT r = {0, 0, 0, 0}; RectF b;
    sz->cy = text(d, w, wl, &r, 0, 0, &b); sz->cx = (int)ceilf(b.Width);
    free(w); return 1;
}

/* ---- enhanced metafiles: a recording DC draws into a bitmap, and the "metafile" is that picture ---- */
int GetEnhMetaFileA(const char *file) { GpImage *img = load(file); return img ? hnew(K_EMF, img) : 0; }
int CopyEnhMetaFileA(int h, const char *file) {
    (void)file; Obj *o = hkind(h, K_EMF); GpImage *c = NULL;
    if (!o || GdipCloneImage(o->ptr, &c)) return 0;
    return hnew(K_EMF, c);
}
int DeleteEnhMetaFile(int h) { Obj *o = hkind(h, K_EMF); if (!o) return 0; obj_free(o); return 1; }
/* the frame is in 0.01 mm; the picture is made at 96 dpi */
int CreateEnhMetaFileA(int ref, const char *file, const RECT *r, const char *desc) {
    (void)ref; (void)file; (void)desc; gdip_up();
    int w = (int)lround((r->right - r->left) / 2540.0 * 96), h = (int)lround((r->bottom - r->top) / 2540.0 * 96);
    GpImage *img = NULL;
    if (w < 1 || h < 1 || GdipCreateBitmapFromScan0(w, h, 0, PF32ARGB, NULL, &img)) return 0;
    Obj *d = new_dc(K_MEMDC, NULL); if (!d) return 0;
    d->bitmap = hnew(K_BITMAP, img); d->emf = 1;
    Obj *b = hget(d->bitmap); b->w = w; b->h = h; b->bpp = 32;
    return hof(d);
}
int CloseEnhMetaFile(int hdc) {
    Obj *d = dcget(hdc); if (!d || !d->emf) return 0;
    Obj *b = hget(d->bitmap); if (d->ptr) GdipDeleteGraphics(d->ptr);
    obj_free(d); b->kind = K_EMF;
    return hof(b);
}
int PlayEnhMetaFile(int hdc, int h, const RECT *r) {
    Obj *d = dcget(hdc), *e = hkind(h, K_EMF); if (!d || !e) return 0;
    unsigned w, hh; GdipGetImageWidth(e->ptr, &w); GdipGetImageHeight(e->ptr, &hh);
    GpGraphics *g = dc_begin(d);
    GpStatus st = g ? GdipDrawImageRectRectI(g, e->ptr, r->left, r->top, r->right - r->left, r->bottom - r->top, 0, 0, w, hh, 2, NULL, NULL, NULL) : 1;
    dc_end(d); return st == 0;
}
int GetEnhMetaFileHeader(int h, int cb, void *out) {
    Obj *e = hkind(h, K_EMF); if (!e) return 0;
    unsigned w, hh; GdipGetImageWidth(e->ptr, &w); GdipGetImageHeight(e->ptr, &hh);
    int hdr[6] = {1, 108, 0, 0, (int)w - 1, (int)hh - 1};
    if (!out) return 108;
    int n = cb < 24 ? cb : 24; memcpy(out, hdr, n); return n;
}

/* ---------------- the libgdiplus interposer ---------------- */
int GdipGetDC(void *g, void **hdc) {
    int (*f)(void *, void **) = real("GdipGetDC"); void *r = NULL; int st = f(g, &r);
    if (st == 0) { Obj *d = new_dc(K_GDC, g); *hdc = d ? (void *)(intptr_t)hof(d) : r; }
    return st;
}
int GdipReleaseDC(void *g, void *hdc) {
    int (*f)(void *, void *) = real("GdipReleaseDC");
    Obj *d = hkind((intptr_t)hdc, K_GDC);
    int st = f(g, d ? d->ptr : hdc);
    if (st == 0 && d) obj_free(d);
    return st;
}
/* Graphics.FromHdc: on a memory DC it draws into the selected bitmap */
int GdipCreateFromHDC(void *hdc, void **g) {
    int (*f)(void *, void **) = real("GdipCreateFromHDC");
    Obj *d = dcget((intptr_t)hdc);
    if (d && d->kind == K_MEMDC) { Obj *b = hkind(d->bitmap, K_BITMAP); if (!b || !b->ptr) return 2; dib_sync(b); return GdipGetImageGraphicsContext(b->ptr, g); }
    if (d && d->kind == K_GDC) return f(d->ptr, g);
    return f(hdc, g);
}
int GdipCreateHBITMAPFromBitmap(void *bmp, void **hbm, int bg) {
    int (*f)(void *, void **, int) = real("GdipCreateHBITMAPFromBitmap"); void *r = NULL; int st = f(bmp, &r, bg);
    if (st == 0) {
        int h = hnew(K_BITMAP, r); Obj *o = hget(h);
        if (o) { unsigned w, hh; GdipGetImageWidth(r, &w); GdipGetImageHeight(r, &hh); o->w = w; o->h = hh; o->bpp = 32; *hbm = (void *)(intptr_t)h; }
        else *hbm = r;
    }
    return st;
}
int GdipCreateBitmapFromHBITMAP(void *hbm, void *pal, void **bmp) {
    int (*f)(void *, void *, void **) = real("GdipCreateBitmapFromHBITMAP");
    Obj *b = hkind((intptr_t)hbm, K_BITMAP);
    if (b) { if (!b->ptr) return 2; dib_sync(b); return f(b->ptr, pal, bmp); }
    return f(hbm, pal, bmp);
}

/* ---------------- user32 ---------------- */
/* the X screen's size (1280x1024 without a display); only XOpenDisplay and size queries, which raise
   no X errors */
static void screen(int *w, int *h) {
    static int sw, sh;
    if (!sw) {
        void *x = dlopen("libX11.so.6", RTLD_LAZY); void *d = NULL;
        void *(*open)(const char *) = x ? dlsym(x, "XOpenDisplay") : NULL;
        if (open && getenv("DISPLAY")) d = open(NULL);
        if (d) {
            int (*def)(void *) = dlsym(x, "XDefaultScreen"), (*dw)(void *, int) = dlsym(x, "XDisplayWidth"), (*dh)(void *, int) = dlsym(x, "XDisplayHeight"), (*close)(void *) = dlsym(x, "XCloseDisplay");
            sw = dw(d, def(d)); sh = dh(d, def(d)); close(d);
        }
        if (sw <= 0 || sh <= 0) { sw = 1280; sh = 1024; }
    }
    *w = sw; *h = sh;
}
int GetSystemMetrics(int i) { return (i == 45 || i == 46) ? 2 : 0; }       /* SM_CXEDGE, SM_CYEDGE */
int MessageBeep(int type) { (void)type; return 1; }
int GetDesktopWindow(void) { return 0xFFF0; }
/* windows belong to Mono's own X11 driver: a DC on one has no surface here, and a window has no
   size or messages that this library could see */
int GetDC(intptr_t hwnd) { (void)hwnd; gdip_up(); Obj *d = new_dc(K_WINDC, NULL); return d ? hof(d) : 0; }
int ReleaseDC(int hwnd, int hdc) { (void)hwnd; Obj *d = hkind(hdc, K_WINDC); if (!d) return 0; obj_free(d); return 1; }
int GetClientRect(int hwnd, RECT *r) { (void)hwnd; memset(r, 0, sizeof *r); return 0; }
static int richedit_para(int hwnd, int msg, void *lp);
int SendMessageA(int hwnd, int msg, int wp, intptr_t lp) {
    (void)wp;
    if (msg == 0x447 || msg == 0x43D) return richedit_para(hwnd, msg, (void *)lp);   /* EM_SETPARAFORMAT, EM_GETPARAFORMAT */
    return msg == 0xBA ? 1 : 0;                                                        /* EM_GETLINECOUNT: 1 */
}
int SetWindowPos(int hwnd, int after, int x, int y, int cx, int cy, int flags) { (void)hwnd; (void)after; (void)x; (void)y; (void)cx; (void)cy; (void)flags; return 1; }
int LockWindowUpdate(int hwnd) { (void)hwnd; return 1; }
int FindWindowA(const char *cls, const char *name) { (void)cls; (void)name; return 0; }
int GetParent(int hwnd) { (void)hwnd; return 0; }
int GetCursorPos(POINT *p) { p->x = p->y = 0; return 1; }
int ScreenToClient(int hwnd, POINT *p) { (void)hwnd; (void)p; return 1; }
/* nothing to wait for: a short pause, then "input arrived" so the caller pumps its messages */
int MsgWaitForMultipleObjects(int n, int h, int all, int ms, int mask) {
    (void)n; (void)h; (void)all; (void)mask;
    usleep((useconds_t)(ms > 10 ? 10 : ms < 0 ? 0 : ms) * 1000);
    return 0;
}
typedef struct { char name[32]; short spec, drv, size, extra; int fields; short orient, paper, plen, pwid, scale, copies, source, quality, color, duplex, yres, tt, collate; char form[32]; short logpix; int bpp, pelsw, pelsh, flags, freq; } DEVMODEA;
int EnumDisplaySettingsA(const char *dev, int mode, DEVMODEA *dm) {
    (void)dev; if (mode != -1 && mode != 0) return 0;
    screen(&dm->pelsw, &dm->pelsh); dm->bpp = 24; dm->freq = 60; dm->fields = 0x1C0000;
    return 1;
}
int SetRect(RECT *r, int l, int t, int rr, int b) { r->left = l; r->top = t; r->right = rr; r->bottom = b; return 1; }
int SetRectEmpty(RECT *r) { memset(r, 0, sizeof *r); return 1; }
int CopyRect(RECT *d, const RECT *s) { *d = *s; return 1; }
int InflateRect(RECT *r, int dx, int dy) { r->left -= dx; r->top -= dy; r->right += dx; r->bottom += dy; return 1; }
int OffsetRect(RECT *r, int dx, int dy) { r->left += dx; r->top += dy; r->right += dx; r->bottom += dy; return 1; }
int IsRectEmpty(const RECT *r) { return r->right <= r->left || r->bottom <= r->top; }
int PtInRect(const RECT *r, int x, int y) { return x >= r->left && x < r->right && y >= r->top && y < r->bottom; }

/* ---------------- RichEdit paragraph format ----------------
   Mono's RichTextBox is managed and never sees EM_* messages. The line spacing that the program sets
   with EM_SETPARAFORMAT is kept per window and given back by EM_GETPARAFORMAT (the comment rules are
   drawn at that spacing). */
typedef struct {
    unsigned cbSize, dwMask; short wNumbering, wEffects; int dxStartIndent, dxRightIndent, dxOffset;
    short wAlignment, cTabCount; int rgxTabs[32]; int dySpaceBefore, dySpaceAfter, dyLineSpacing;
    short sStyle; unsigned char bLineSpacingRule, bOutlineLevel;
} PARAFORMAT2;                                  /* the head of PARAFORMAT2, up to the spacing rule */
#define PFM_LINESPACING 0x100
#define NPARA 512
static struct { int hwnd, spacing; unsigned char rule; } Para[NPARA];
static int richedit_para(int hwnd, int msg, void *lp) {
    PARAFORMAT2 *pf = lp; int i, free_i = -1;
    if (!pf) return 0;
    for (i = 0; i < NPARA && Para[i].hwnd != hwnd; i++) if (free_i < 0 && !Para[i].hwnd) free_i = i;
    if (msg == 0x43D) {                         /* EM_GETPARAFORMAT: single spacing until one was set */
        pf->dwMask |= PFM_LINESPACING;
        pf->dyLineSpacing = i < NPARA ? Para[i].spacing : 0;
        pf->bLineSpacingRule = i < NPARA ? Para[i].rule : 0;
        return (int)pf->dwMask;
    }
    if (!(pf->dwMask & PFM_LINESPACING)) return 1;
    if (i == NPARA) i = free_i >= 0 ? free_i : (int)((unsigned)hwnd % NPARA);
    Para[i].hwnd = hwnd; Para[i].spacing = pf->dyLineSpacing; Para[i].rule = pf->bLineSpacingRule;
    return 1;
}

/* ---------------- kernel32 ---------------- */
void RtlMoveMemory(void *d, void *s, int n) {
    d = resolve(d); s = resolve(s);
    if (d && s && n > 0) memmove(d, s, (size_t)n);
}
int lstrlenA(int p) { const char *s = resolve((void *)(intptr_t)p); return s && (uintptr_t)s != (uintptr_t)p ? (int)strlen(s) : 0; }
char *lstrcpyA(char *d, void *s) { const char *src = resolve(s); if (d && src && src != s) strcpy(d, src); return d; }
void *GetModuleHandleA(const char *name) { (void)name; return dlopen(NULL, RTLD_LAZY); }
void *GetProcAddress(void *mod, const char *name) { (void)mod; Dl_info i; dladdr((void *)GetProcAddress, &i); void *h = dlopen(i.dli_fname, RTLD_LAZY | RTLD_NOLOAD); return h ? dlsym(h, name) : NULL; }
int IsWow64Process(void *proc, int *wow) { (void)proc; *wow = 0; return 1; }   /* a 64-bit process is not WOW64 */

typedef struct { unsigned attr; unsigned ft[6]; unsigned sizeHigh, sizeLow, res0, res1; char name[260], alt[14]; } FINDDATA;
static int find_fill(Obj *f, FINDDATA *fd) {
    struct dirent *e;
    while ((e = readdir(f->ptr)))
        if (!fnmatch(f->text, e->d_name, 0)) {
            char *full; struct stat st; memset(fd, 0, sizeof *fd);
            if (asprintf(&full, "%s/%s", f->cache ? (char *)f->cache : ".", e->d_name) < 0) return 0;
            int ok = stat(full, &st) == 0; free(full);
            fd->attr = ok && S_ISDIR(st.st_mode) ? 0x10 : 0x80;
            if (e->d_name[0] == '.' && strcmp(e->d_name, ".") && strcmp(e->d_name, "..")) fd->attr |= 2;
            if (ok) { fd->sizeLow = (unsigned)st.st_size; fd->sizeHigh = (unsigned)((uint64_t)st.st_size >> 32); }
            snprintf(fd->name, sizeof fd->name, "%s", e->d_name);
            return 1;
        }
    return 0;
}
int FindFirstFileA(const char *pattern, FINDDATA *fd) {
    char *p = unix_path(pattern), *slash = strrchr(p, '/'), *dir = slash ? p : ".", *pat = slash ? slash + 1 : p;
    if (slash) *slash = 0;
    DIR *dd = opendir(*dir ? dir : "/");
    if (!dd) { free(p); return -1; }
    int h = hnew(K_FIND, dd); Obj *f = hget(h);
    f->text = strdup(strcmp(pat, "*.*") ? pat : "*"); f->cache = strdup(*dir ? dir : "/");
    free(p);
    if (!find_fill(f, fd)) { free(f->cache); f->cache = NULL; obj_free(f); return -1; }
    return h;
}
int FindNextFileA(int h, FINDDATA *fd) { Obj *f = hkind(h, K_FIND); return f ? find_fill(f, fd) : 0; }
int FindClose(int h) { Obj *f = hkind(h, K_FIND); if (!f) return 0; free(f->cache); f->cache = NULL; obj_free(f); return 1; }

/* ---------------- shell32 ---------------- */
/* "open": the file goes to the desktop's xdg-open (started apart, so no child is left to reap); over 32 on success */
int ShellExecuteA(void *hwnd, const char *op, const char *file, const char *par, const char *dir, int show) {
    (void)hwnd; (void)op; (void)par; (void)dir; (void)show;
    char *p = unix_path(file); pid_t pid = fork();
    if (pid == 0) { if (fork() == 0) { execlp("xdg-open", "xdg-open", p, (char *)NULL); _exit(127); } _exit(0); }
    free(p); if (pid < 0) return 0;
    waitpid(pid, NULL, 0); return 42;
}
static int copy_path(const char *from, const char *to) {
    struct stat st; if (stat(from, &st)) return 1;
    if (S_ISDIR(st.st_mode)) {
        mkdir(to, 0777); DIR *d = opendir(from); struct dirent *e; int err = 0;
        if (!d) return 1;
        while ((e = readdir(d))) {
            if (!strcmp(e->d_name, ".") || !strcmp(e->d_name, "..")) continue;
            char *a, *b; if (asprintf(&a, "%s/%s", from, e->d_name) < 0 || asprintf(&b, "%s/%s", to, e->d_name) < 0) return 1;
            err |= copy_path(a, b); free(a); free(b);
        }
        closedir(d); return err;
    }
    FILE *in = fopen(from, "rb"), *out = in ? fopen(to, "wb") : NULL; char buf[65536]; size_t n; int err = !out;
    while (out && (n = fread(buf, 1, sizeof buf, in)) > 0) if (fwrite(buf, 1, n, out) != n) err = 1;
    if (in) fclose(in); if (out && fclose(out)) err = 1;
    return err;
}
typedef struct { int hwnd; unsigned func; const char *from, *to; unsigned short flags; int aborted, mappings; const char *title; } SHFILEOPSTRUCTA;
/* FO_COPY (a wildcard in the last part of the source copies every match) and FO_RENAME; 0 on success */
int SHFileOperationA(SHFILEOPSTRUCTA *op) {
    char *from = unix_path(op->from), *to = unix_path(op->to); int err = 0;
    op->aborted = 0;
    if (op->func == 2) {
        char *slash = strrchr(from, '/'), *pat = slash ? slash + 1 : from, *dir = slash ? from : "."; struct stat st;
        int todir = !stat(to, &st) && S_ISDIR(st.st_mode);
        if (strpbrk(pat, "*?")) {
            if (slash) *slash = 0;
            DIR *d = opendir(*dir ? dir : "/"); struct dirent *e;
            if (!d) err = 1;
            while (d && (e = readdir(d))) {
                if (!strcmp(e->d_name, ".") || !strcmp(e->d_name, "..") || fnmatch(pat, e->d_name, 0)) continue;
                char *a, *b; if (asprintf(&a, "%s/%s", dir, e->d_name) < 0 || asprintf(&b, "%s/%s", to, e->d_name) < 0) { err = 1; break; }
                err |= copy_path(a, b); free(a); free(b);
            }
            if (d) closedir(d);
        } else {
            char *b; if (asprintf(&b, "%s/%s", to, pat) < 0) b = NULL;
            err = b ? copy_path(from, todir ? b : to) : 1; free(b);
        }
    } else if (op->func == 4) err = rename(from, to) != 0;
    else err = 1;
    free(from); free(to);
    return err;
}
/* CSIDL_PERSONAL and the rest: the home folder. The buffer is MAX_PATH long. */
int SHGetSpecialFolderPathA(int hwnd, char *path, int csidl, int create) {
    (void)hwnd; (void)csidl; (void)create; const char *home = getenv("HOME");
    if (!home) return 0;
    snprintf(path, 260, "%s", home); return 1;
}

/* ---------------- winspool.drv: one A4 printer ---------------- */
int OpenPrinterA(const char *name, int *ph, void *def) {
    (void)def; *ph = 0; if (!name || !*name) return 0;
    *ph = hnew(K_PRINTER, NULL); Obj *p = hget(*ph); if (!p) return 0;
    p->text = strdup(name); return 1;
}
int ClosePrinter(int h) { Obj *p = hkind(h, K_PRINTER); if (!p) return 0; obj_free(p); return 1; }
static int str_handle(const char *s) { int h = hnew(K_STR, strdup(s)); return h; }
/* level 2 only, laid out for 32-bit pointers; the string pointers are small numbers for lstrlenA/lstrcpyA */
int GetPrinterA(int h, int level, unsigned char *buf, int cb, int *needed) {
    Obj *p = hkind(h, K_PRINTER); if (!p || level != 2) return 0;
    *needed = 84;
    if (!buf || cb < 84) return 0;
    int pi[21] = {0};
    pi[1] = str_handle(p->text); pi[3] = str_handle("LPT1:"); pi[4] = str_handle("winshim A4");
    pi[14] = 1; pi[15] = 1;
    memcpy(buf, pi, sizeof pi); return 1;
}
static void a4_devmode(DEVMODEA *dm, const char *name) {
    memset(dm, 0, sizeof *dm);
    snprintf(dm->name, sizeof dm->name, "%s", name ? name : "");
    dm->spec = 0x401; dm->size = (short)sizeof *dm;
    dm->fields = 0x1 | 0x2 | 0x100 | 0x400 | 0x800 | 0x1000 | 0x2000 | 0x8000 | 0x10000;
    dm->orient = 1; dm->paper = 9; dm->plen = 2970; dm->pwid = 2100; dm->scale = 100; dm->copies = 1; dm->source = 7;
    dm->quality = name && strstr(name, "PDF") ? 600 : -4; dm->color = 2;   /* a paper printer: DMRES_HIGH */ dm->duplex = 1; dm->yres = 600; dm->collate = 1;
    snprintf(dm->form, sizeof dm->form, "A4");
}
/* fMode 0: the DEVMODE size; DM_OUT_BUFFER: an A4 portrait DEVMODE */
int DocumentPropertiesA(int hwnd, int h, const char *name, void *out, void *in, int mode) {
    (void)hwnd; (void)in;
    if (!hkind(h, K_PRINTER)) return -1;
    if (mode == 0 || !out) return (int)sizeof(DEVMODEA);
    if (mode & 2) a4_devmode(out, name);
    return 1;
}
/* DC_PAPERS, DC_DUPLEX, DC_ENUMRESOLUTIONS, DC_COLORDEVICE */
int DeviceCapabilitiesA(const char *dev, const char *port, int idx, void *out, void *dm) {
    (void)dev; (void)port; (void)dm;
    if (!(uint32_t)(uintptr_t)out) out = NULL;           /* ByVal 0 from an Integer parameter */
    static const short papers[] = {9, 13};                 /* A4, B5 */
    static const int res[] = {600, 600, 300, 300};
    switch (idx) {
    case 2: if (out) memcpy(out, papers, sizeof papers); return 2;
    case 7: return 1;
    case 13: if (out) memcpy(out, res, sizeof res); return 2;
    case 32: return 1;
    }
    return -1;
}

/* ---------------- libcups: the same printers for Mono's System.Drawing.Printing ----------------
   The start scripts put a link named libcups.so.2 to this file first on LD_LIBRARY_PATH. Only the calls
   with which Mono lists printers, reads their settings and prints are here: a paper printer (the default)
   and a PDF writer under the name the program looks for, both with the papers and resolutions of
   DeviceCapabilitiesA above. The PPD structures are laid out as Mono's System.Drawing reads them. */
typedef struct { char *name, *instance; int is_default, num_options; void *options; } cups_dest_t;
typedef struct { char *name, *value; } cups_option_t;
static cups_option_t cups_duplex = {"Duplex", "None"};   /* the paper printer prints on both sides */
typedef struct { unsigned char marked; char choice[41], text[81]; char *code; void *option; } ppd_choice_t;
typedef struct { unsigned char conflicted; char keyword[41], defchoice[41], text[81]; int ui, section; float order; int num_choices; ppd_choice_t *choices; } ppd_option_t;
typedef struct { int marked; char name[41]; float width, length, left, bottom, right, top; } ppd_size_t;
typedef struct { int language_level, color_device, variable_sizes, accurate_screens, contone_only, landscape, model_number, manual_copies, throughput, colorspace;
                 char *patches; int num_emulations; void *emulations; char *jcl_begin, *jcl_ps, *jcl_end, *lang_encoding, *lang_version, *modelname, *ttrasterizer,
                 *manufacturer, *product, *nickname, *shortnickname; int num_groups; void *groups; int num_sizes; ppd_size_t *sizes; } ppd_file_t;
static const char *cups_names[] = {"A4-Printer", "Adobe PDF"};
static ppd_choice_t ppd_papers[] = {{0, "A4", "A4", NULL, NULL}, {0, "B5", "B5 (JIS)", NULL, NULL}};
static ppd_choice_t ppd_dpi[] = {{0, "600dpi", "600 dpi", NULL, NULL}, {0, "300dpi", "300 dpi", NULL, NULL}};
static ppd_option_t ppd_options[] = {{0, "PageSize", "A4", "Media Size", 1, 0, 10, 2, ppd_papers}, {0, "Resolution", "600dpi", "Resolution", 1, 0, 20, 2, ppd_dpi}};
static ppd_size_t ppd_sizes[] = {{0, "A4", 595.5, 842, 12, 12, 583, 830}, {0, "B5", 516.3, 728.7, 12, 12, 504, 717}};
static ppd_file_t ppd = {.language_level = 3, .color_device = 1, .landscape = 90, .num_sizes = 2, .sizes = ppd_sizes};
const char *cupsGetDefault(void) { return cups_names[0]; }
int cupsGetDests(cups_dest_t **dests) {
    *dests = calloc(2, sizeof **dests);
    for (int i = 0; i < 2; i++) { (*dests)[i].name = strdup(cups_names[i]); (*dests)[i].is_default = i == 0; }
    (*dests)[0].num_options = 1; (*dests)[0].options = &cups_duplex;
    return 2;
}
void cupsFreeDests(int n, cups_dest_t *dests) { for (int i = 0; i < n; i++) free(dests[i].name); free(dests); }
const char *cupsGetPPD(const char *printer) { (void)printer; return "winshim.ppd"; }
ppd_file_t *ppdOpenFile(const char *file) { (void)file; return &ppd; }
ppd_option_t *ppdFindOption(ppd_file_t *p, const char *keyword) {
    (void)p; for (int i = 0; i < 2; i++) if (!strcmp(ppd_options[i].keyword, keyword)) return &ppd_options[i];
    return NULL;
}
void ppdClose(ppd_file_t *p) { (void)p; }
/* A print job: Mono writes it (PostScript) to the file from cupsTempFd and hands it over with its
   options ("copies=2 Collate=True ..."). The printer keeps it as $HOME/printer/<n>.ps and adds the line
   "<n>.ps <TAB> printer <TAB> title <TAB> options" to $HOME/printer/jobs.txt. */
int cupsTempFd(char *buf, int len) {
    char t[] = "/tmp/winshim-job-XXXXXX"; int fd = mkstemp(t);
    snprintf(buf, len, "%s", t); return fd;
}
int cupsParseOptions(const char *arg, int n, cups_option_t **options) {
    char *s = strdup(arg ? arg : ""), *save = NULL;
    for (char *w = strtok_r(s, " ", &save); w; w = strtok_r(NULL, " ", &save)) {
        char *eq = strchr(w, '='); if (eq) *eq = 0;
        *options = realloc(*options, sizeof **options * (n + 1));
        (*options)[n].name = strdup(w); (*options)[n].value = strdup(eq ? eq + 1 : ""); n++;
    }
    free(s); return n;
}
void cupsFreeOptions(int n, cups_option_t *options) {
    for (int i = 0; i < n; i++) { free(options[i].name); free(options[i].value); }
    free(options);
}
int cupsPrintFile(const char *printer, const char *file, const char *title, int n, cups_option_t *options) {
    const char *home = getenv("HOME"); char dir[1024], path[1100], buf[65536]; int job = 1;
    snprintf(dir, sizeof dir, "%s/printer", home ? home : "/tmp"); mkdir(dir, 0755);
    snprintf(path, sizeof path, "%s/jobs.txt", dir);
    FILE *log = fopen(path, "r"); int c;
    while (log && (c = fgetc(log)) != EOF) if (c == '\n') job++;
    if (log) fclose(log);
    snprintf(path, sizeof path, "%s/%d.ps", dir, job);
    FILE *in = fopen(file, "rb"), *out = fopen(path, "wb"); size_t k;
    while (in && out && (k = fread(buf, 1, sizeof buf, in)) > 0) fwrite(buf, 1, k, out);
    if (in) fclose(in);
    if (out) fclose(out);
    snprintf(path, sizeof path, "%s/jobs.txt", dir);
    if (!(log = fopen(path, "a"))) return 0;
    fprintf(log, "%d.ps\t%s\t%s\t", job, printer, title ? title : "");
    for (int i = 0; i < n; i++) fprintf(log, "%s%s=%s", i ? " " : "", options[i].name, options[i].value);
    fputc('\n', log); fclose(log);
    return job;
}

/* ---------------- advapi32: the registry, kept in one text file ---------------- */
/* lines: "K\t<key>" or "V\t<key>\t<name>\t<type>\t<data>"; keys are case-insensitive */
typedef struct { char *key, *name, *data; int type; } RegLine;
static RegLine *reg; static int nreg, reg_loaded;
static char *reg_file(void) {
    static char path[1024]; const char *home = getenv("HOME");
    snprintf(path, sizeof path, "%s/.winshim-registry", home ? home : "/tmp"); return path;
}
static void reg_load(void) {
    if (reg_loaded) return; reg_loaded = 1;
    FILE *f = fopen(reg_file(), "r"); char *line = NULL; size_t cap = 0;
    while (f && getline(&line, &cap, f) > 0) {
        line[strcspn(line, "\n")] = 0;
        char *k = strtok(line, "\t"), *key = strtok(NULL, "\t"), *name = strtok(NULL, "\t"), *type = strtok(NULL, "\t"), *data = strtok(NULL, "");
        if (!k || !key) continue;
        reg = realloc(reg, sizeof *reg * (nreg + 1));
        reg[nreg++] = (RegLine){strdup(key), *k == 'V' && name ? strdup(name) : NULL, strdup(data ? data : ""), type ? atoi(type) : 0};
    }
    free(line); if (f) fclose(f);
}
static void reg_save(void) {
    FILE *f = fopen(reg_file(), "w"); if (!f) return;
    for (int i = 0; i < nreg; i++)
        if (reg[i].name) fprintf(f, "V\t%s\t%s\t%d\t%s\n", reg[i].key, reg[i].name, reg[i].type, reg[i].data);
        else fprintf(f, "K\t%s\n", reg[i].key);
    fclose(f);
}
static char *reg_path(int hkey, const char *sub) {
    Obj *k = hkind(hkey, K_REGKEY); char *p;
    const char *root = k ? k->text : hkey == (int)0x80000001 ? "HKCU" : hkey == (int)0x80000002 ? "HKLM" : hkey == (int)0x80000000 ? "HKCR" : NULL;
    if (!root) return NULL;
    if (asprintf(&p, "%s%s%s", root, sub && *sub ? "\\" : "", sub ? sub : "") < 0) return NULL;
    return p;
}
static int reg_find(const char *key, const char *name) {
    for (int i = 0; i < nreg; i++)
        if (!strcasecmp(reg[i].key, key) && (name ? reg[i].name && !strcasecmp(reg[i].name, name) : !reg[i].name)) return i;
    return -1;
}
static int key_exists(const char *key) {
    size_t n = strlen(key);
    for (int i = 0; i < nreg; i++) if (!strncasecmp(reg[i].key, key, n) && (!reg[i].key[n] || reg[i].key[n] == '\\')) return 1;
    return 0;
}
static int open_key(const char *p, int *ph) { int h = hnew(K_REGKEY, NULL); Obj *k = hget(h); if (!k) return 8; k->text = strdup(p); *ph = h; return 0; }
int RegOpenKeyExA(int hkey, const char *sub, int opt, int sam, int *ph) {
    (void)opt; (void)sam; reg_load(); *ph = 0;
    char *p = reg_path(hkey, sub); if (!p) return 6;
    int r = key_exists(p) ? open_key(p, ph) : 2;
    free(p); return r;
}
int RegCreateKeyExA(int hkey, const char *sub, int res, const char *cls, int opt, int sam, void *sa, int *ph, int *disp) {
    (void)res; (void)cls; (void)opt; (void)sam; (void)sa; reg_load();
    char *p = reg_path(hkey, sub); if (!p) return 6;
    int existed = key_exists(p);
    if (!existed) { reg = realloc(reg, sizeof *reg * (nreg + 1)); reg[nreg++] = (RegLine){strdup(p), NULL, strdup(""), 0}; reg_save(); }
    if (disp) *disp = existed ? 2 : 1;
    int r = open_key(p, ph); free(p); return r;
}
int RegCloseKey(int h) { Obj *k = hkind(h, K_REGKEY); if (!k) return 6; obj_free(k); return 0; }
/* REG_SZ takes the string, REG_DWORD the address of an Integer (a PointerOfInteger number) */
int RegSetValueExA(int h, const char *name, int res, int type, void *data, int cb) {
    (void)res; (void)cb; Obj *k = hkind(h, K_REGKEY); if (!k) return 6; reg_load();
    char buf[32]; const char *v;
    if (type == 4) { int *ip = resolve((void *)(intptr_t)(int)(intptr_t)data); snprintf(buf, sizeof buf, "%d", ip ? *ip : 0); v = buf; } else v = data ? data : "";
    int i = reg_find(k->text, name ? name : "");
    if (i < 0) { reg = realloc(reg, sizeof *reg * (nreg + 1)); i = nreg++; reg[i] = (RegLine){strdup(k->text), strdup(name ? name : ""), NULL, 0}; }
    free(reg[i].data); reg[i].data = strdup(v); reg[i].type = type;
    for (char *c = reg[i].data; *c; c++) if (*c == '\n' || *c == '\t') *c = ' ';
    reg_save(); return 0;
}
int RegDeleteValueA(int h, const char *name) {
    Obj *k = hkind(h, K_REGKEY); if (!k) return 6; reg_load();
    int i = reg_find(k->text, name ? name : ""); if (i < 0) return 2;
    free(reg[i].key); free(reg[i].name); free(reg[i].data); reg[i] = reg[--nreg];
    reg_save(); return 0;
}
static int value_at(const char *key, int index) {
    for (int i = 0, n = 0; i < nreg; i++) if (reg[i].name && !strcasecmp(reg[i].key, key) && n++ == index) return i;
    return -1;
}
int RegEnumValueA(int h, int index, char *name, int *cbName, void *res, int *type, unsigned char *data, int *cbData) {
    (void)res; Obj *k = hkind(h, K_REGKEY); if (!k) return 6; reg_load();
    int i = value_at(k->text, index); if (i < 0) return 259;               /* ERROR_NO_MORE_ITEMS */
    int nl = (int)strlen(reg[i].name), dl = reg[i].type == 4 ? 4 : (int)strlen(reg[i].data) + 1;
    if (*cbName <= nl || (data && *cbData < dl)) { *cbName = nl; *cbData = dl; return 234; }   /* ERROR_MORE_DATA */
    memcpy(name, reg[i].name, nl + 1); *cbName = nl;
    if (type) *type = reg[i].type;
    if (data) { if (reg[i].type == 4) { int v = atoi(reg[i].data); memcpy(data, &v, 4); } else memcpy(data, reg[i].data, dl); }
    *cbData = dl; return 0;
}
/* the out-parameters are addresses as Integers (PointerOfInteger numbers) or 0 */
int RegQueryInfoKeyA(int h, char *cls, int pcls, int r, int subkeys, int maxsub, int maxcls, int values, int maxname, int maxval, int sd, int ft) {
    (void)cls; (void)pcls; (void)r; (void)maxcls; (void)sd; (void)ft;
    Obj *k = hkind(h, K_REGKEY); if (!k) return 6; reg_load();
    int nv = 0, mn = 0, mv = 0, ns = 0;
    for (int i = 0; i < nreg; i++) if (reg[i].name && !strcasecmp(reg[i].key, k->text)) { nv++; if ((int)strlen(reg[i].name) > mn) mn = (int)strlen(reg[i].name); if ((int)strlen(reg[i].data) + 1 > mv) mv = (int)strlen(reg[i].data) + 1; }
    size_t n = strlen(k->text);
    for (int i = 0; i < nreg; i++) if (!reg[i].name && !strncasecmp(reg[i].key, k->text, n) && reg[i].key[n] == '\\' && !strchr(reg[i].key + n + 1, '\\')) ns++;
    int *p;
    if ((p = resolve((void *)(intptr_t)subkeys)) && subkeys) *p = ns;
    if ((p = resolve((void *)(intptr_t)maxsub)) && maxsub) *p = 0;
    if ((p = resolve((void *)(intptr_t)values)) && values) *p = nv;
    if ((p = resolve((void *)(intptr_t)maxname)) && maxname) *p = mn;
    if ((p = resolve((void *)(intptr_t)maxval)) && maxval) *p = mv;
    return 0;
}
