/* Stand-in for weslycln.dll, the native library of the locally installed HDN (Wesly) client.
 * It works in the client's folder, the current directory that HDNCommunicator.WeslyClientPath sets:
 *   weslycln.ini   "node=<node number>" and "certdays=<days the certificate stays valid>"
 *                  (0: no end date, negative: expired; no such line: no certificate)
 *   outbox/        hdnSend puts each file it sends here
 *   inbox/<node>/  messages waiting from that node; hdnReceiveFrom takes the oldest by name
 * The return codes are those HDNCommunicator.GetMessage knows. */
#include <ctype.h>
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define NO_MESSAGE 0x1F7
#define NO_SIGNATURE 0x3EA
#define NO_FILE 0x3F1
#define CANNOT_OPEN 0x3F3
#define CANNOT_READ 0x3F4
#define DISK_FULL 0x3F6

static int setting(const char *key, char *value, size_t size)
{
    char line[512];
    size_t n = strlen(key);
    int found = 0;
    FILE *f = fopen("weslycln.ini", "r");
    if (!f)
        return 0;
    while (!found && fgets(line, sizeof line, f))
        if (!strncmp(line, key, n) && line[n] == '=') {
            line[strcspn(line, "\r\n")] = 0;
            snprintf(value, size, "%s", line + n + 1);
            found = 1;
        }
    fclose(f);
    return found;
}

static int copy(const char *from, const char *to)
{
    char buf[8192];
    size_t n;
    int rc = 0;
    FILE *in = fopen(from, "rb"), *out;
    if (!in)
        return CANNOT_OPEN;
    if (!(out = fopen(to, "wb"))) {
        fclose(in);
        return DISK_FULL;
    }
    while (!rc && (n = fread(buf, 1, sizeof buf, in)) > 0)
        if (fwrite(buf, 1, n, out) != n)
            rc = DISK_FULL;
    if (ferror(in))
        rc = CANNOT_READ;
    fclose(in);
    if (fclose(out))
        rc = DISK_FULL;
    return rc;
}

/* One root element, every tag closed in order, quotes closed, nothing but space outside the root. */
static int well_formed(const char *p)
{
    char open[64][128];
    int depth = 0, root = 0;
    if (!strncmp(p, "\xEF\xBB\xBF", 3))
        p += 3;
    while (*p) {
        const char *name, *q;
        size_t len;
        char quote = 0;
        int closing;
        if (*p != '<') {
            if (!depth && !isspace((unsigned char)*p))
                return 0;
            p++;
            continue;
        }
        if (!strncmp(p, "<?", 2) || !strncmp(p, "<!--", 4) || !strncmp(p, "<![CDATA[", 9)) {
            const char *end = p[1] == '?' ? "?>" : p[2] == '-' ? "-->" : "]]>";
            if (!(q = strstr(p, end)) || (end[0] == ']' && !depth))
                return 0;
            p = q + strlen(end);
            continue;
        }
        closing = p[1] == '/';
        name = p + 1 + closing;
        len = strcspn(name, " \t\r\n/>");
        if (!len || len >= sizeof open[0] || name[0] == '!')
            return 0;
        for (q = name + len; *q && (quote || *q != '>'); q++)
            if (quote ? *q == quote : (*q == '"' || *q == '\''))
                quote = quote ? 0 : *q;
        if (!*q)
            return 0;
        if (closing) {
            if (!depth || strncmp(open[depth - 1], name, len) || open[depth - 1][len])
                return 0;
            depth--;
        } else {
            if ((!depth && root) || depth == 64)
                return 0;
            root = 1;
            if (q[-1] != '/') {
                memcpy(open[depth], name, len);
                open[depth++][len] = 0;
            }
        }
        p = q + 1;
    }
    return root && !depth;
}

int hdnIsCertActive(void)
{
    char days[32];
    return setting("certdays", days, sizeof days) ? atoi(days) : -1;
}

int hdnGetNodeNumber(char *buffer, int *size)
{
    char node[128] = "";
    setting("node", node, sizeof node);
    snprintf(buffer, *size, "%s", node);
    return 0;
}

int hdnSend(const char *filename)
{
    char target[4096];
    const char *name = filename + strlen(filename);
    struct stat st;
    if (hdnIsCertActive() < 0)
        return NO_SIGNATURE;
    if (stat(filename, &st))
        return NO_FILE;
    while (name > filename && name[-1] != '/' && name[-1] != '\\')
        name--;
    mkdir("outbox", 0777);
    snprintf(target, sizeof target, "outbox/%s", name);
    return copy(filename, target);
}

int hdnReceiveFrom(int fromNode, const char *filename, int *msgsToReceive)
{
    char folder[64], oldest[256] = "", source[512];
    struct dirent *entry;
    int waiting = 0, rc;
    DIR *dir;
    snprintf(folder, sizeof folder, "inbox/%d", fromNode);
    *msgsToReceive = 0;
    if (!(dir = opendir(folder)))
        return NO_MESSAGE;
    while ((entry = readdir(dir)))
        if (entry->d_name[0] != '.') {
            waiting++;
            if (!oldest[0] || strcmp(entry->d_name, oldest) < 0)
                snprintf(oldest, sizeof oldest, "%s", entry->d_name);
        }
    closedir(dir);
    if (!waiting)
        return NO_MESSAGE;
    snprintf(source, sizeof source, "%s/%s", folder, oldest);
    if ((rc = copy(source, filename)))
        return rc;
    remove(source);
    *msgsToReceive = waiting - 1;
    return 0;
}

int hdnValidate(const char *filename)
{
    FILE *f = fopen(filename, "rb");
    char *text;
    long size;
    int ok;
    if (!f)
        return NO_FILE;
    fseek(f, 0, SEEK_END);
    size = ftell(f);
    rewind(f);
    text = calloc(1, size + 1);
    ok = text && fread(text, 1, size, f) == (size_t)size && well_formed(text);
    fclose(f);
    free(text);
    return ok ? 0 : CANNOT_READ;
}
