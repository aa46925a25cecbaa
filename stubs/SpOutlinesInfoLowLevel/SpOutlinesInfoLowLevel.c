/*
 * A plain stand-in for SpOutlinesInfoLowLevel.dll, the host's outlining library that
 * Outlining/Outlining.vb reaches by DllImport. It reports no outlines, so no region is
 * collapsed. Build: gcc -shared -fPIC -o libSpOutlinesInfoLowLevel.so SpOutlinesInfoLowLevel.c
 * Strings arrive as UTF-16 (LPWStr); the DTE argument is only a pointer and is not used.
 */
#include <stdint.h>
#include <stddef.h>

/* Initialize(DTE): 0 is success. */
int Initialize(void *appObj) { (void)appObj; return 0; }

void UnInitialize(void) { }

/* MakeSnapshot(file name): -1 for a null name, -1010 for an empty one, else 0 with no outlines. */
int MakeSnapshot(const uint16_t *fileName)
{
    if (fileName == NULL) return -1;
    if (fileName[0] == 0) return -1010;
    return 0;
}

void ClearSnapshot(void) { }

int GetOutlinesCount(void) { return 0; }

/* There are no outlines, so every index is out of range: -1. */
int GetStartLine(int index) { (void)index; return -1; }
int GetStartLineOffset(int index) { (void)index; return -1; }
int GetEndLine(int index) { (void)index; return -1; }
int GetEndLineOffset(int index) { (void)index; return -1; }
int IsClientControlled(int index) { (void)index; return -1; }
int IsEditorControlled(int index) { (void)index; return -1; }
int IsCollapsed(int index) { (void)index; return -1; }
int IsExpanded(int index) { (void)index; return -1; }
int GetBannerLength(int index) { (void)index; return -1; }
int GetSpannedTextLength(int index) { (void)index; return -1; }

/* -1 for a null buffer, -2 for a bad index (every index here). */
int GetBanner(int index, uint16_t *banner)
{
    (void)index;
    if (banner == NULL) return -1;
    return -2;
}

int GetSpannedText(int index, uint16_t *spannedText)
{
    (void)index;
    if (spannedText == NULL) return -1;
    return -2;
}
