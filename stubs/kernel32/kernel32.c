/* Stand-in for KERNEL32.DLL's GetPrivateProfileString, the one function of that Windows DLL that
 * Module1.vb declares and the program calls (Sub_GetIni). A Windows DLL cannot be had under Mono,
 * so this library is preloaded into mono (LD_PRELOAD) and answers the Declare itself: it reads
 * the named INI file and copies the value of [section] key=value, or else the default. */
#include <ctype.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>

static char *trim(char *s)
{
    char *e;

    while (isspace((unsigned char)*s))
        s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1]))
        *--e = '\0';
    return s;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *returned, int size, const char *file)
{
    char path[4096], line[4096], *p, *mark;
    const char *value = def ? def : "";
    int in_section = 0, n;
    FILE *f;

    snprintf(path, sizeof path, "%s", file);
    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    f = fopen(path, "r");
    while (f && fgets(line, sizeof line, f)) {
        p = trim(line);
        if (*p == '[') {
            if ((mark = strchr(p, ']')) != NULL)
                *mark = '\0';
            in_section = strcasecmp(trim(p + 1), section) == 0;
        } else if (in_section && (mark = strchr(p, '=')) != NULL) {
            *mark = '\0';
            if (strcasecmp(trim(p), key) == 0) {
                value = trim(mark + 1);
                break;
            }
        }
    }
    if (f)
        fclose(f);
    n = (int)strlen(value);
    if (n > size - 1)
        n = size - 1;
    memcpy(returned, value, n);
    returned[n] = '\0';
    return n;
}
