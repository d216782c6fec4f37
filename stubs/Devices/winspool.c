/* Stand-in for the printer side of winspool.drv (the spooler's RAW printing calls that
 * 007_EllaNex's CRawPrinter makes), for machines without Windows printers. A printer is a folder:
 * printers/<printer name>/ under the working directory (or under $PRINTERS_DIR when set).
 * OpenPrinterA fails for a name with no folder; each document printed between StartDocPrinterA and
 * EndDocPrinter is written byte for byte to the next free file job1.prn, job2.prn, ... there. */
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define ERROR_INVALID_PRINTER_NAME 1801
#define ERROR_INVALID_HANDLE 6

typedef struct { char *pDocName, *pOutputFile, *pDatatype; } DOC_INFO_1A;
typedef struct { char dir[4096]; FILE *job; } Printer;

int OpenPrinterA(const char *name, Printer **handle, void *defaults)
{
    const char *root = getenv("PRINTERS_DIR");
    struct stat st;
    Printer *p;
    *handle = NULL;
    if (name == NULL || *name == 0 || strchr(name, '/') != NULL) { errno = ERROR_INVALID_PRINTER_NAME; return 0; }
    p = calloc(1, sizeof(Printer));
    snprintf(p->dir, sizeof p->dir, "%s/%s", root ? root : "printers", name);
    if (stat(p->dir, &st) != 0 || !S_ISDIR(st.st_mode)) { free(p); errno = ERROR_INVALID_PRINTER_NAME; return 0; }
    *handle = p;
    return 1;
}

int StartDocPrinterA(Printer *p, int level, DOC_INFO_1A *info)
{
    char path[4200];
    struct stat st;
    int n;
    if (p == NULL || p->job != NULL || level != 1) { errno = ERROR_INVALID_HANDLE; return 0; }
    for (n = 1;; n++) {
        snprintf(path, sizeof path, "%s/job%d.prn", p->dir, n);
        if (stat(path, &st) != 0) break;
    }
    p->job = fopen(path, "wb");
    return p->job != NULL;
}

int StartPagePrinter(Printer *p) { return p != NULL && p->job != NULL; }
int EndPagePrinter(Printer *p) { return p != NULL && p->job != NULL; }

int WritePrinter(Printer *p, const void *bytes, int count, int *written)
{
    *written = 0;
    if (p == NULL || p->job == NULL) { errno = ERROR_INVALID_HANDLE; return 0; }
    *written = (int)fwrite(bytes, 1, count, p->job);
    return *written == count;
}

int EndDocPrinter(Printer *p)
{
    int ok;
    if (p == NULL || p->job == NULL) { errno = ERROR_INVALID_HANDLE; return 0; }
    ok = fclose(p->job) == 0;
    p->job = NULL;
    return ok;
}

int ClosePrinter(Printer *p)
{
    if (p == NULL) { errno = ERROR_INVALID_HANDLE; return 0; }
    if (p->job != NULL) fclose(p->job);
    free(p);
    return 1;
}
