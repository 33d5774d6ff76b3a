/* Stand-in for Windows oleaut32 OleCreatePropertyFrame, called by part 005 MiravelBox to show a capture
 * driver's property pages. There are no COM property pages here, so no dialog opens: the frame reports on
 * standard error which pages it was asked to show and returns as if the user had closed it at once. */
#include <stdio.h>
#include <stdint.h>

typedef struct { uint32_t d1; uint16_t d2, d3; uint8_t d4[8]; } CLSID;

int OleCreatePropertyFrame(void *owner, int x, int y, const uint16_t *caption, int objects, void **unknowns,
                           int pages, const CLSID *clsids, int lcid, int reserved, void *reserved2)
{
    int i;
    fprintf(stderr, "Property frame \"");
    for (i = 0; caption && caption[i]; i++) fputc(caption[i] < 128 ? caption[i] : '?', stderr);
    fprintf(stderr, "\" for %d object(s), %d page(s):", objects, pages);
    for (i = 0; clsids && i < pages; i++)
        fprintf(stderr, " {%08x-%04x-%04x-%02x%02x-%02x%02x%02x%02x%02x%02x}", clsids[i].d1, clsids[i].d2, clsids[i].d3,
                clsids[i].d4[0], clsids[i].d4[1], clsids[i].d4[2], clsids[i].d4[3], clsids[i].d4[4], clsids[i].d4[5],
                clsids[i].d4[6], clsids[i].d4[7]);
    fputc('\n', stderr);
    return 0;
}
