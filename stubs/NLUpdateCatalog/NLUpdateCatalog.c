/* Stand-in for NLUpdateCatalog.dll: adds the type resource files named in a list file to the catalog of a folder. */
#include <stdio.h>
#include <string.h>
#include <sys/stat.h>

int lcadrf_add_resource(const char *catalogFile, const char *name);

static int copy_file(const char *from, const char *to)
{
    FILE *in = fopen(from, "rb"), *out;
    char buffer[4096];
    size_t n;
    if (!in) return -1;
    out = fopen(to, "wb");
    if (!out) { fclose(in); return -1; }
    while ((n = fread(buffer, 1, sizeof buffer, in)) > 0) fwrite(buffer, 1, n, out);
    fclose(in);
    fclose(out);
    return 0;
}

/* The callers pass Windows paths: a backslash separates folders as a slash does. */
static const char *unix_path(const char *path, char *buffer, size_t size)
{
    char *c;
    if (!path) return NULL;
    snprintf(buffer, size, "%s", path);
    for (c = buffer; *c; c++) if (*c == '\\') *c = '/';
    return buffer;
}

/* Error codes as the callers report them: 2 bad resource folder, 3 bad list file, 4 list not opened, 5 bad line,
   6 empty list, 7 bad catalog path, 8 catalog not opened, 11 file not added. */
int UpdateCatalog(const char *key, const char *typeDirectory, const char *listFile, const char *catalogPath)
{
    struct stat st;
    char line[512], from[1024], to[1024], catalog[1024], types[1024], listPath[1024], catalogFolder[1024];
    int count = 0;
    FILE *list;

    typeDirectory = unix_path(typeDirectory, types, sizeof types);
    listFile = unix_path(listFile, listPath, sizeof listPath);
    catalogPath = unix_path(catalogPath, catalogFolder, sizeof catalogFolder);

    if (!typeDirectory || stat(typeDirectory, &st) != 0 || !S_ISDIR(st.st_mode)) return 2;
    if (!listFile || !*listFile) return 3;
    if (!catalogPath || stat(catalogPath, &st) != 0 || !S_ISDIR(st.st_mode)) return 7;
    snprintf(catalog, sizeof catalog, "%s/LDRF.CAT", catalogPath);
    if (stat(catalog, &st) != 0) return 8;
    list = fopen(listFile, "r");
    if (!list) return 4;
    while (fgets(line, sizeof line, list))
    {
        line[strcspn(line, "\r\n")] = 0;
        if (!*line) continue;
        if (strchr(line, '/') || strchr(line, '\\') || !strchr(line, '.')) { fclose(list); return 5; }
        snprintf(from, sizeof from, "%s/%s", typeDirectory, line);
        snprintf(to, sizeof to, "%s/%s", catalogPath, line);
        if (copy_file(from, to) != 0) { fclose(list); return 11; }
        if (lcadrf_add_resource(catalog, line) != 0) { fclose(list); return 8; }
        count++;
    }
    fclose(list);
    return count == 0 ? 6 : 0;
}
