/* Stand-in for the parts of Windows' kernel32 that TrackSkull declares: the INI file calls
   GetPrivateProfileString and WritePrivateProfileStringA, reading and writing real INI files
   (sections and keys matched without regard to case, lines ended with CR LF), and Sleep.
   Built as libkernel32.so beside TrackSkull.exe; TrackSkull.exe.config maps kernel32.dll to it. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

#define MAXLINES 4096
#define MAXLINE 32768

static char *trim(char *s) {
    char *e;
    while (*s == ' ' || *s == '\t') s++;
    e = s + strlen(s);
    while (e > s && (e[-1] == '\r' || e[-1] == '\n' || e[-1] == ' ' || e[-1] == '\t')) *--e = 0;
    return s;
}

/* Reads the file into lines; returns the count, 0 when it does not exist. */
static int read_lines(const char *file, char **lines) {
    FILE *f = fopen(file, "r");
    char buf[MAXLINE];
    int n = 0;
    if (!f) return 0;
    while (n < MAXLINES && fgets(buf, sizeof buf, f)) lines[n++] = strdup(trim(buf));
    fclose(f);
    return n;
}

/* 1 when line is the header of section. */
static int is_section(const char *line, const char *section) {
    size_t len = strlen(section);
    return line[0] == '[' && strncasecmp(line + 1, section, len) == 0 && line[len + 1] == ']';
}

/* Length of the key part when line sets key, else 0. */
static size_t key_of(const char *line, const char *key) {
    const char *eq = strchr(line, '=');
    size_t len;
    if (!eq || line[0] == '[') return 0;
    len = eq - line;
    while (len > 0 && (line[len - 1] == ' ' || line[len - 1] == '\t')) len--;
    return (len == strlen(key) && strncasecmp(line, key, len) == 0) ? (size_t)(eq - line) : 0;
}

static int get_string(const char *section, const char *key, const char *def, char *out, int size, const char *file) {
    char *lines[MAXLINES];
    int n = read_lines(file, lines), i, in = 0;
    const char *value = def ? def : "";
    char *found = NULL;
    size_t at;
    for (i = 0; i < n && !found; i++) {
        if (lines[i][0] == '[') in = is_section(lines[i], section);
        else if (in && (at = key_of(lines[i], key))) found = trim(lines[i] + at + 1);
    }
    if (found) value = found;
    if (size > 0) {
        strncpy(out, value, size - 1);
        out[size - 1] = 0;
    }
    for (i = 0; i < n; i++) free(lines[i]);
    return size > 0 ? (int)strlen(out) : 0;
}

int GetPrivateProfileString(const char *a, const char *k, const char *d, char *o, int s, const char *f) { return get_string(a, k, d, o, s, f); }
int GetPrivateProfileStringA(const char *a, const char *k, const char *d, char *o, int s, const char *f) { return get_string(a, k, d, o, s, f); }

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file) {
    char *lines[MAXLINES];
    int n = read_lines(file, lines), i, in = 0, sect = -1, last = -1, done = 0;
    FILE *f;
    for (i = 0; i < n; i++) {
        if (lines[i][0] == '[') {
            in = is_section(lines[i], section);
            if (in) sect = last = i;
        } else if (in) {
            if (lines[i][0]) last = i;
            if (key_of(lines[i], key)) {
                free(lines[i]);
                lines[i] = malloc(strlen(key) + strlen(value) + 2);
                sprintf(lines[i], "%s=%s", key, value);
                done = 1;
            }
        }
    }
    f = fopen(file, "w");
    if (!f) return 0;
    for (i = 0; i < n; i++) {
        fprintf(f, "%s\r\n", lines[i]);
        if (!done && i == last) { fprintf(f, "%s=%s\r\n", key, value); done = 1; }
        free(lines[i]);
    }
    if (!done && sect < 0) fprintf(f, "[%s]\r\n%s=%s\r\n", section, key, value);
    fclose(f);
    return 1;
}

void Sleep(unsigned int ms) { usleep((useconds_t)ms * 1000); }
