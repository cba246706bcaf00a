/*
 * Stand-in for the Windows system DLLs user32, uxtheme, shell32, shlwapi, wininet and
 * comctl32, for the entry points the product crosses when it runs under Mono on Linux.
 * Each answers as Windows does when the call has no visible effect here; the menu calls
 * log what they were asked (to the file named by WIN32STUB_LOG, else to stderr).
 * build.sh compiles this one file and installs it under every name Mono probes
 * (libuser32.so, libUser32.so, libuxtheme.so, ...).
 */
#include <stdarg.h>
#include <stddef.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef int32_t BOOL;
typedef uint32_t DWORD;
typedef uint32_t UINT;
typedef int32_t HRESULT;
typedef uint16_t WCHAR;

static void stub_log(const char *fmt, ...)
{
    const char *path = getenv("WIN32STUB_LOG");
    FILE *f = path ? fopen(path, "a") : stderr;
    va_list ap;
    if (!f) return;
    va_start(ap, fmt);
    vfprintf(f, fmt, ap);
    va_end(ap);
    fputc('\n', f);
    if (f != stderr) fclose(f); else fflush(f);
}

/* UTF-16 to UTF-8 into buf (for the log). */
static const char *utf8(const WCHAR *s, char *buf, size_t size)
{
    size_t n = 0;
    if (!s) return "(null)";
    while (*s && n + 5 < size) {
        uint32_t c = *s++;
        if (c >= 0xD800 && c < 0xDC00 && *s >= 0xDC00 && *s < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*s++ - 0xDC00);
        if (c < 0x80) buf[n++] = (char)c;
        else if (c < 0x800) { buf[n++] = 0xC0 | (c >> 6); buf[n++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { buf[n++] = 0xE0 | (c >> 12); buf[n++] = 0x80 | ((c >> 6) & 0x3F); buf[n++] = 0x80 | (c & 0x3F); }
        else { buf[n++] = 0xF0 | (c >> 18); buf[n++] = 0x80 | ((c >> 12) & 0x3F); buf[n++] = 0x80 | ((c >> 6) & 0x3F); buf[n++] = 0x80 | (c & 0x3F); }
    }
    buf[n] = 0;
    return buf;
}

/* ---- uxtheme ---- */
HRESULT SetWindowTheme(void *hwnd, const WCHAR *subAppName, const WCHAR *subIdList)
{
    return 0; /* S_OK */
}

/* ---- shell32 ---- */
void SHChangeNotify(int32_t eventId, UINT flags, const void *item1, const void *item2)
{
}

/* ---- shlwapi ---- */
/* No association is registered with a shell here: HRESULT_FROM_WIN32(ERROR_NO_ASSOCIATION),
 * *pcchOut untouched. */
HRESULT AssocQueryStringW(int32_t flags, int32_t str, const WCHAR *assoc, const WCHAR *extra, WCHAR *out, DWORD *cchOut)
{
    return (HRESULT)0x80070483;
}

/* A string not starting with '@' is copied unchanged; "@module,-id" needs a Windows module,
 * which is not found here: HRESULT_FROM_WIN32(ERROR_MOD_NOT_FOUND). */
HRESULT SHLoadIndirectStringW(const WCHAR *source, WCHAR *outBuf, UINT cchOutBuf, void **reserved)
{
    UINT n = 0;
    if (!source || !outBuf || cchOutBuf == 0) return (HRESULT)0x80070057; /* E_INVALIDARG */
    if (source[0] == '@') return (HRESULT)0x8007007E;
    while (source[n] && n + 1 < cchOutBuf) { outBuf[n] = source[n]; n++; }
    outBuf[n] = 0;
    return 0;
}

/* ---- wininet ---- */
BOOL InternetSetOptionW(void *hInternet, DWORD option, void *buffer, DWORD bufferLength)
{
    return 1;
}

/* ---- user32 ---- */
/* The window is not flashing before the call. */
BOOL FlashWindowEx(const void *fwInfo)
{
    return 0;
}

typedef struct {
    UINT cbSize, fMask, fType, fState, wID;
    void *hSubMenu, *hbmpChecked, *hbmpUnchecked;
    uintptr_t dwItemData;
    WCHAR *dwTypeData;
    UINT cch;
    void *hbmpItem;
} MENUITEMINFOW;

#define MIIM_SUBMENU 0x4
#define MIIM_TYPE 0x10
#define MIIM_STRING 0x40
#define MF_BYPOSITION 0x400
#define MF_SEPARATOR 0x800
#define MFT_NOTSTRING (0x4 | 0x100 | 0x800)

static uintptr_t last_menu = 0x1000;

void *CreatePopupMenu(void)
{
    void *menu = (void *)__sync_add_and_fetch(&last_menu, 4);
    stub_log("CreatePopupMenu() = %p", menu);
    return menu;
}

BOOL InsertMenuW(void *menu, UINT position, UINT flags, uintptr_t idNewItem, const WCHAR *newItem)
{
    char text[512];
    stub_log("InsertMenu(menu=%p, %s=%u, flags=0x%x, id=%lu, text=%s)", menu,
             (flags & MF_BYPOSITION) ? "position" : "command", position, flags, (unsigned long)idNewItem,
             (flags & MF_SEPARATOR) ? "(separator)" : utf8(newItem, text, sizeof text));
    return 1;
}

BOOL InsertMenuItemW(void *menu, UINT item, BOOL byPosition, const MENUITEMINFOW *mii)
{
    char text[512];
    int isText = (mii->fMask & (MIIM_TYPE | MIIM_STRING)) && !(mii->fType & MFT_NOTSTRING);
    stub_log("InsertMenuItem(menu=%p, %s=%u, mask=0x%x, id=%u, state=0x%x, submenu=%p, text=%s)", menu,
             byPosition ? "position" : "command", item, mii->fMask, mii->wID, mii->fState,
             (mii->fMask & MIIM_SUBMENU) ? mii->hSubMenu : NULL,
             isText ? utf8(mii->dwTypeData, text, sizeof text) : "(none)");
    return 1;
}

/* Window parenting for a property page's dialog procedure: the host (the Explorer stand-in)
 * places the page's control itself, so these only log what they were asked. */
void *SetParent(void *child, void *parent)
{
    stub_log("SetParent(child=%p, parent=%p)", child, parent);
    return NULL;
}

void *GetParent(void *hwnd)
{
    return NULL;
}

int32_t SetWindowLongW(void *hwnd, int32_t index, int32_t value)
{
    stub_log("SetWindowLong(hwnd=%p, index=%d, value=%d)", hwnd, index, value);
    return 0;
}

/* ---- comctl32 ---- */
typedef struct PROPSHEETPAGEW PROPSHEETPAGEW;
typedef UINT (*LPFNPSPCALLBACKW)(void *hwnd, UINT msg, PROPSHEETPAGEW *ppsp);
struct PROPSHEETPAGEW {
    DWORD dwSize, dwFlags;
    void *hInstance, *pszTemplate, *hIcon;
    WCHAR *pszTitle;
    void *pfnDlgProc;
    intptr_t lParam;
    LPFNPSPCALLBACKW pfnCallback;
    UINT *pcRefParent;
    WCHAR *pszHeaderTitle, *pszHeaderSubTitle;
    void *hActCtx;
};

#define PROPSHEETPAGEW_V1_SIZE offsetof(PROPSHEETPAGEW, pszHeaderTitle)
#define PSP_USETITLE 0x8
#define PSP_USECALLBACK 0x80
#define PSPCB_RELEASE 1

/* The page handle: the sheet's own copy of the caller's PROPSHEETPAGE, title included. */
typedef struct {
    WCHAR *title;
    PROPSHEETPAGEW psp;
} PAGE;

void *CreatePropertySheetPageW(const PROPSHEETPAGEW *psp)
{
    size_t size;
    PAGE *page;
    if (!psp || psp->dwSize < PROPSHEETPAGEW_V1_SIZE) return NULL;
    size = psp->dwSize > sizeof(PROPSHEETPAGEW) ? psp->dwSize : sizeof(PROPSHEETPAGEW);
    page = calloc(1, offsetof(PAGE, psp) + size);
    if (!page) return NULL;
    memcpy(&page->psp, psp, psp->dwSize);
    if ((psp->dwFlags & PSP_USETITLE) && (uintptr_t)psp->pszTitle > 0xFFFF) {
        size_t n = 0;
        while (psp->pszTitle[n]) n++;
        page->title = malloc((n + 1) * sizeof(WCHAR));
        if (page->title) memcpy(page->title, psp->pszTitle, (n + 1) * sizeof(WCHAR));
        page->psp.pszTitle = page->title;
    }
    return &page->psp;
}

BOOL DestroyPropertySheetPage(void *hPage)
{
    PAGE *page;
    if (!hPage) return 0;
    page = (PAGE *)((char *)hPage - offsetof(PAGE, psp));
    if ((page->psp.dwFlags & PSP_USECALLBACK) && page->psp.pfnCallback)
        page->psp.pfnCallback(NULL, PSPCB_RELEASE, &page->psp);
    free(page->title);
    free(page);
    return 1;
}
