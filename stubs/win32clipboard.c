/* Stand-in for the Win32 clipboard calls of user32.dll and kernel32.dll that FormActivation
 * declares; Linux has neither. Built as libuser32.so and libkernel32.so (stubs/build.sh), which
 * Mono finds through LD_LIBRARY_PATH. Memory is really allocated and locked; the CF_TEXT text
 * handed to SetClipboardData is kept and, when ASTRO_CLIPBOARD names a file, written there. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define CF_TEXT 1

static int clipboard_open = 0;
static void *clipboard_text = NULL;

void *GlobalAlloc(unsigned int flags, size_t size) { return calloc(1, size ? size : 1); }
void *GlobalLock(void *hMem) { return hMem; }
int GlobalUnlock(void *hMem) { return hMem != NULL; }

int OpenClipboard(void *owner) {
    if (clipboard_open) return 0;
    clipboard_open = 1;
    return 1;
}

int EmptyClipboard(void) {
    if (!clipboard_open) return 0;
    free(clipboard_text);
    clipboard_text = NULL;
    return 1;
}

void *SetClipboardData(unsigned int format, void *hMem) {
    if (!clipboard_open || format != CF_TEXT) return NULL;
    clipboard_text = hMem;
    const char *path = getenv("ASTRO_CLIPBOARD");
    if (path) {
        FILE *f = fopen(path, "w");
        if (!f) return NULL;
        fputs((const char *)hMem, f);
        fclose(f);
    }
    return hMem;
}

int CloseClipboard(void) {
    if (!clipboard_open) return 0;
    clipboard_open = 0;
    return 1;
}
