/* Stand-in for HAMLOG's Hamlog50.dll and THW2VBNET.dll under Mono, built as libHamlog50.so and
   libTHW2VBNET.so: the calls Hamlog.vb makes. The log at hamlogpath is a text file, one QSO a line,
   fields separated by commas: call, date yy/mm/dd, time hh:mmJ or hh:mmU, report sent, report
   received, MHz, mode, code, QSL, and up to seven more. Empty lines are no QSO. */
#include <stdio.h>
#include <string.h>

typedef struct {
    unsigned char lupdt[4];
    int Rcount, hsize, recnm, fHdl;
    unsigned char Temp[260];
} TDBFh;

/* Handles Th1 and Th2 of Hamlog.vb. */
static struct {
    char path[4096];
    char qso[4096];
} thw[2];

static void unix_path(const char *in, char *out, size_t n)
{
    size_t i;
    for (i = 0; in && in[i] && i + 1 < n; i++)
        out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = 0;
}

/* Copies QSO n (1 is the first) of the log into out, when out is given; returns the number of
   QSOs counted up to n, or all of them for n = 0. */
static int read_qso(const char *path, int n, char *out, size_t size)
{
    char line[4096];
    int count = 0;
    FILE *f = fopen(path, "r");
    if (!f)
        return 0;
    while (fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        if (!*line)
            continue;
        if (++count == n) {
            if (out)
                snprintf(out, size, "%s", line);
            break;
        }
    }
    fclose(f);
    return count;
}

/* Hamlog50.dll */
int SetDbsShare(int on)
{
    return 1;
}

int dbf_open(char **s, TDBFh *d)
{
    char path[4096];
    unix_path(*s, path, sizeof path);
    d->Rcount = read_qso(path, 0, NULL, 0);
    return d->Rcount;
}

int dbf_rcount(TDBFh *d)
{
    return d->Rcount;
}

void dbf_close(TDBFh *d)
{
}

/* THW2VBNET.dll */
int InitHamlogDLL(void)
{
    return 1;
}

void DoneHamlogDLL(void)
{
}

int HamlogOpen(int handle, const char *f, int v)
{
    FILE *file;
    if (handle < 0 || handle > 1)
        return 0;
    unix_path(f, thw[handle].path, sizeof thw[handle].path);
    thw[handle].qso[0] = 0;
    file = fopen(thw[handle].path, "r");
    if (!file)
        return 0;
    fclose(file);
    return 1;
}

void HamlogClose(int handle, int i)
{
}

int THW_read(int handle, int n, int i)
{
    if (handle < 0 || handle > 1)
        return 0;
    thw[handle].qso[0] = 0;
    return read_qso(thw[handle].path, n, thw[handle].qso, sizeof thw[handle].qso) == n && n > 0;
}

/* Field index (1 is the call) of the QSO read last, cut to size - 1 bytes. */
int THWVB_ReadBuffer(char *s, int size, int handle, int index)
{
    const char *p;
    size_t len;
    int k;
    if (size <= 0)
        return 0;
    s[0] = 0;
    if (handle < 0 || handle > 1 || index < 1)
        return 0;
    p = thw[handle].qso;
    for (k = 1; k < index && p; k++) {
        p = strchr(p, ',');
        if (p)
            p++;
    }
    if (!p)
        return 0;
    len = strcspn(p, ",");
    if (len > (size_t)size - 1)
        len = size - 1;
    memcpy(s, p, len);
    s[len] = 0;
    return (int)len;
}
