/*
 * Stand-in for libcups (libcups.so.2), the CUPS client library through which Mono's System.Drawing
 * printing lists the system's print queues. Only the calls it makes to list the printers and to load
 * one printer's settings are here: cupsGetDefault, cupsGetDests, cupsFreeDests, cupsGetPPD and
 * ppdOpenFile. The printers are those that the rundll32.exe stand-in (stubs/WindowsTools) records,
 * one name a line, in $PRINTER_STUB_DIR/printers (default ~/.printerfixer-stub/printers); unlike CUPS
 * queue names they may hold spaces. None is the default and none has a PPD file.
 * Built with gcc into bin/libcups.so.2 during the build; LD_LIBRARY_PATH puts it before the real one.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

/* The layouts of cups_option_t and cups_dest_t, as Mono reads them. */
typedef struct { char *name; char *value; } cups_option_t;
typedef struct { char *name; char *instance; int is_default; int num_options; cups_option_t *options; } cups_dest_t;

/* No printer is the default. */
const char *cupsGetDefault(void)
{
    return NULL;
}

/* Lists the recorded printers, in the file's order, without options; returns their number. */
int cupsGetDests(cups_dest_t **dests)
{
    char path[4096], line[1024];
    const char *dir = getenv("PRINTER_STUB_DIR");
    const char *home = getenv("HOME");
    int count = 0;
    FILE *file;

    if (dir && *dir)
        snprintf(path, sizeof path, "%s/printers", dir);
    else
        snprintf(path, sizeof path, "%s/.printerfixer-stub/printers", home ? home : "");
    *dests = NULL;
    if (!(file = fopen(path, "r")))
        return 0;
    while (fgets(line, sizeof line, file)) {
        line[strcspn(line, "\r\n")] = 0;
        if (!*line)
            continue;
        *dests = realloc(*dests, (count + 1) * sizeof **dests);
        memset(*dests + count, 0, sizeof **dests);
        (*dests)[count++].name = strdup(line);
    }
    fclose(file);
    return count;
}

void cupsFreeDests(int num_dests, cups_dest_t *dests)
{
    for (int i = 0; i < num_dests; i++)
        free(dests[i].name);
    free(dests);
}

/* No printer has a PPD file, so there is none to open. */
const char *cupsGetPPD(const char *name)
{
    return NULL;
}

void *ppdOpenFile(const char *filename)
{
    return NULL;
}
