/* Stand-in for Windows' print spooler (winspool.Drv), built as stubs/libwinspool.Drv.so.
   It holds just the seven entry points that src/Printer.vb declares. A printer is a folder
   under $WINSPOOL_DIR, named as the printer; each document becomes a new file in it. */
#include <errno.h>
#include <fcntl.h>
#include <limits.h>
#include <stdio.h>
#include <stdlib.h>
#include <sys/stat.h>

typedef struct { char *pDocName; char *pOutputFile; char *pDataType; } DOC_INFO_1;
typedef struct { char dir[PATH_MAX]; FILE *doc; } Printer;

int OpenPrinterA(const char *name, void **hPrinter, void *defaults) {
    const char *root = getenv("WINSPOOL_DIR");
    struct stat st;
    Printer *p;
    int found;
    if (root == NULL) { errno = ENOENT; return 0; }
    p = calloc(1, sizeof *p);
    snprintf(p->dir, sizeof p->dir, "%s/%s", root, name);
    found = stat(p->dir, &st) == 0;
    if (found && !S_ISDIR(st.st_mode)) { found = 0; errno = ENOTDIR; }
    if (!found) { free(p); return 0; }
    *hPrinter = p;
    return 1;
}

int StartDocPrinterA(Printer *p, int level, DOC_INFO_1 *info) {
    char path[PATH_MAX + 64];
    int job, fd;
    if (p->doc != NULL) { errno = EBUSY; return 0; }
    /* The first free job number names the file, so no document overwrites another. */
    for (job = 1;; job++) {
        snprintf(path, sizeof path, "%s/%d %s.prn", p->dir, job, info->pDocName ? info->pDocName : "");
        fd = open(path, O_WRONLY | O_CREAT | O_EXCL, 0644);
        if (fd >= 0) break;
        if (errno != EEXIST) return 0;
    }
    p->doc = fdopen(fd, "wb");
    return job;
}

int StartPagePrinter(Printer *p) { if (p->doc == NULL) errno = EINVAL; return p->doc != NULL; }

int EndPagePrinter(Printer *p) { if (p->doc == NULL) errno = EINVAL; return p->doc != NULL; }

int WritePrinter(Printer *p, const void *bytes, int count, int *written) {
    *written = 0;
    if (p->doc == NULL) { errno = EINVAL; return 0; }
    *written = (int)fwrite(bytes, 1, (size_t)count, p->doc);
    return *written == count;
}

int EndDocPrinter(Printer *p) {
    int ok;
    if (p->doc == NULL) { errno = EINVAL; return 0; }
    ok = fclose(p->doc) == 0;
    p->doc = NULL;
    return ok;
}

int ClosePrinter(Printer *p) {
    if (p->doc != NULL) fclose(p->doc);
    free(p);
    return 1;
}
