/* Stand-in for lcadrf32.dll, the LonWorks catalog resource library: registers a type resource file in a catalog file. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

/* Adds <addOn file="name"/> to the catalog file (once). 0 on success, -1 when the catalog cannot be read or written. */
int lcadrf_add_resource(const char *catalogFile, const char *name)
{
    FILE *f = fopen(catalogFile, "rb");
    if (!f) return -1;
    fseek(f, 0, SEEK_END);
    long size = ftell(f);
    fseek(f, 0, SEEK_SET);
    char *text = malloc(size + 1);
    if (!text || fread(text, 1, size, f) != (size_t)size) { fclose(f); free(text); return -1; }
    fclose(f);
    text[size] = 0;

    char entry[1024];
    snprintf(entry, sizeof entry, "<addOn file=\"%s\" />", name);
    char *end = strstr(text, "</catalog>");
    if (strstr(text, entry) || !end) { free(text); return end ? 0 : -1; }

    f = fopen(catalogFile, "wb");
    if (!f) { free(text); return -1; }
    fwrite(text, 1, end - text, f);
    fprintf(f, "  %s\n%s", entry, end);
    fclose(f);
    free(text);
    return 0;
}
