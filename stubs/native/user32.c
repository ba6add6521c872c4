/* Stand-in for the icon calls of Windows' user32.dll where there is none: this system has no
 * imageres.dll, so no icon is ever extracted. */
unsigned PrivateExtractIconsW(const void *file, int index, int cx, int cy, void **icons, unsigned *ids, unsigned count, unsigned flags) { return 0; }

int DestroyIcon(void *icon) { return 1; }
