/* Stand-in for the Windows kernel32 INI call GetPrivateProfileString, which Linux lacks.
   Built as libkernel32.so by Kernel32Ini.csproj and copied beside each program that references
   that project; Mono resolves the code's `Declare ... Lib "kernel32"` / DllImport("kernel32") to
   it there. Strings come as Mono marshals Auto/Ansi strings on Linux (UTF-8, NUL-terminated).
   Only the form the callers use (ZZDahsIniMain): one key of one section. As on Windows: section
   and key names match without regard to case, names and values are trimmed, one pair of quotes
   around a value is dropped, lines starting with ';' are comments, the first match wins, a
   missing file, section or key gives the default (trailing blanks removed), and the result is
   cut to nSize - 1 characters; the return value is the number of characters copied. */
#include <ctype.h>
#include <stdio.h>
#include <string.h>
#include <strings.h>

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = '\0';
    return s;
}

static int copy_out(const char *value, char *buffer, int size)
{
    int n = (int)strlen(value);
    if (buffer == NULL || size <= 0) return 0;
    if (n > size - 1) n = size - 1;
    memcpy(buffer, value, n);
    buffer[n] = '\0';
    return n;
}

int GetPrivateProfileString(const char *section, const char *key, const char *deflt,
                            char *buffer, int size, const char *fileName)
{
    char line[4096], path[4096], *p, *e, *eq;
    int inSection = 0, n;
    FILE *f;

    if (section != NULL && key != NULL && fileName != NULL && strlen(fileName) < sizeof path) {
        strcpy(path, fileName);
        for (p = path; *p; p++) if (*p == '\\') *p = '/';
        f = fopen(path, "r");
        if (f != NULL) {
            while (fgets(line, sizeof line, f) != NULL) {
                p = line;
                if (strncmp(p, "\xEF\xBB\xBF", 3) == 0) p += 3;
                p = trim(p);
                if (*p == '[') {
                    e = strchr(++p, ']');
                    if (e != NULL) *e = '\0';
                    inSection = strcasecmp(trim(p), section) == 0;
                } else if (inSection && *p != ';' && (eq = strchr(p, '=')) != NULL) {
                    *eq = '\0';
                    if (strcasecmp(trim(p), key) != 0) continue;
                    p = trim(eq + 1);
                    n = (int)strlen(p);
                    if (n >= 2 && (p[0] == '"' || p[0] == '\'') && p[n - 1] == p[0]) {
                        p[n - 1] = '\0';
                        p++;
                    }
                    fclose(f);
                    return copy_out(p, buffer, size);
                }
            }
            fclose(f);
        }
    }
    if (deflt == NULL) deflt = "";
    n = (int)strlen(deflt);
    while (n > 0 && deflt[n - 1] == ' ') n--;
    if (n >= (int)sizeof line) n = sizeof line - 1;
    memcpy(line, deflt, n);
    line[n] = '\0';
    return copy_out(line, buffer, size);
}
