/* Stand-in for the two Windows Kernel32 INI functions that Form1 calls through DllImport:
   GetPrivateProfileString and WritePrivateProfileString, with their ANSI behaviour. Built by
   Stubs.vbproj with gcc into libKernel32.so beside MITEVIO.exe on Linux, where Mono looks first;
   on Windows the real Kernel32 serves. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Reads the whole file, its name with "\" turned into "/"; NULL when it is missing. */
static char *load(const char *name, char *path, size_t size)
{
    FILE *f;
    long n;
    char *text;
    snprintf(path, size, "%s", name);
    for (char *p = path; *p; p++)
        if (*p == '\\') *p = '/';
    if (!(f = fopen(path, "rb"))) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    rewind(f);
    text = calloc(n + 1, 1);
    n = fread(text, 1, n, f);
    fclose(f);
    return text;
}

/* Whether p..q, trimmed, is name, without regard to case. */
static int match(const char *p, const char *q, const char *name)
{
    while (p < q && isspace((unsigned char)*p)) p++;
    while (q > p && isspace((unsigned char)q[-1])) q--;
    return (size_t)(q - p) == strlen(name) && strncasecmp(p, name, q - p) == 0;
}

/* Sets *line to the start of key's line in [section] (NULL when missing), and *end to the end of
   the section's last non-blank line (NULL when the section is missing). */
static void find(char *text, const char *section, const char *key, char **line, char **end)
{
    int in = 0;
    *line = *end = NULL;
    for (char *s = text; *s; s = *s ? s + 1 : s) {
        char *p = s + strspn(s, " \t\r");
        char *q;
        s += strcspn(s, "\n");
        if (*p == '[') {
            q = strchr(p, ']');
            in = q && q < s && match(p + 1, q, section);
            if (in) *end = s;
        } else if (in && p < s) {
            *end = s;
            q = memchr(p, '=', s - p);
            if (q && match(p, q, key)) {
                *line = p;
                return;
            }
        }
    }
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *buf, int size, const char *file)
{
    char path[4096], *line = NULL, *end, *text = load(file, path, sizeof path);
    const char *value = def ? def : "";
    size_t n = strlen(value);
    if (text) find(text, section, key, &line, &end);
    if (line) {
        char *e = line + strcspn(line, "\n");
        value = strchr(line, '=') + 1;
        while (value < e && isspace((unsigned char)*value)) value++;
        while (e > value && isspace((unsigned char)e[-1])) e--;
        n = e - value;
    }
    if (n > (size_t)size - 1) n = size - 1;
    memcpy(buf, value, n);
    buf[n] = 0;
    free(text);
    return (int)n;
}

int WritePrivateProfileString(const char *section, const char *key, const char *value,
                              const char *file)
{
    char path[4096], *line, *end, *text = load(file, path, sizeof path);
    FILE *f;
    if (!text) text = calloc(1, 1);
    find(text, section, key, &line, &end);
    if (!(f = fopen(path, "wb"))) {
        free(text);
        return 0;
    }
    if (line) {
        fwrite(text, 1, line - text, f);
        fprintf(f, "%s=%s%s", key, value, line + strcspn(line, "\r\n"));
    } else if (end) {
        fwrite(text, 1, end - text, f);
        fprintf(f, "\n%s=%s%s", key, value, end);
    } else {
        fputs(text, f);
        if (*text && text[strlen(text) - 1] != '\n') fputs("\n", f);
        fprintf(f, "[%s]\n%s=%s\n", section, key, value);
    }
    fclose(f);
    free(text);
    return 1;
}
