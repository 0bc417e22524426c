/* Stand-in for kernel32's GetPrivateProfileStringA (Windows can't be had here): Mono loads this
   library for "kernel32" (libkernel32.so beside App.exe). It reads the INI file for real: section
   and key without regard to case, blanks around them trimmed, the default when either is missing;
   backslashes in the file name are taken as slashes. Returns the length copied, as Windows does. */
#include <ctype.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

unsigned int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                                      char *out, unsigned int size, const char *file)
{
    char path[4096], line[4096], found[4096], *p, *s;
    const char *val = def ? def : "";
    size_t n;
    int inSection = 0;
    FILE *f;

    if (!out || size == 0) return 0;
    snprintf(path, sizeof path, "%s", file ? file : "");
    for (p = path; *p; p++) if (*p == '\\') *p = '/';
    f = fopen(path, "r");
    while (f && section && key && fgets(line, sizeof line, f)) {
        s = trim(line);
        if (*s == '[') {
            if ((p = strchr(s, ']'))) *p = 0;
            inSection = strcasecmp(trim(s + 1), section) == 0;
        } else if (inSection && *s != ';' && (p = strchr(s, '='))) {
            *p = 0;
            if (strcasecmp(trim(s), key) == 0) {
                snprintf(found, sizeof found, "%s", trim(p + 1));
                val = found;
                break;
            }
        }
    }
    if (f) fclose(f);
    n = strlen(val);
    if (n > size - 1) n = size - 1;
    memcpy(out, val, n);
    out[n] = 0;
    return (unsigned int)n;
}
