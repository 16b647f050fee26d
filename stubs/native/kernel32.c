/* Stand-in for the INI calls of Windows' Kernel32 (GetPrivateProfileString, WritePrivateProfileString),
 * which Linux lacks. Mapped with Mono's dllmap (TorronexFrameworkVB.dll.config). Sections and keys match
 * without case, values are trimmed, the default comes back when a key is absent, a null key removes the
 * section and a null value removes the key. Backslashes in the path are read as folders. */
#include <ctype.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAXLINES 4096

static char *path_of(const char *name) {
    char *p = strdup(name);
    for (char *c = p; *c; c++) if (*c == '\\') *c = '/';
    return p;
}

static char *trim(char *s) {
    while (isspace((unsigned char)*s)) s++;
    char *e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Reads the file into lines (without line ends); returns the count. */
static int load(const char *file, char **lines) {
    char *p = path_of(file);
    FILE *f = fopen(p, "r");
    free(p);
    int n = 0;
    if (!f) return 0;
    char buf[8192];
    while (n < MAXLINES && fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        lines[n++] = strdup(buf);
    }
    fclose(f);
    return n;
}

static int save(const char *file, char **lines, int n) {
    char *p = path_of(file);
    FILE *f = fopen(p, "w");
    free(p);
    if (!f) return 0;
    for (int i = 0; i < n; i++) if (lines[i]) fprintf(f, "%s\r\n", lines[i]);
    fclose(f);
    return 1;
}

/* Section name of a "[name]" line, or NULL. */
static int is_section(const char *line, const char *name) {
    char tmp[8192];
    snprintf(tmp, sizeof tmp, "%s", line);
    char *s = trim(tmp);
    size_t len = strlen(s);
    if (len < 2 || s[0] != '[' || s[len - 1] != ']') return 0;
    s[len - 1] = 0;
    return name == NULL || strcasecmp(trim(s + 1), name) == 0;
}

/* Value of a "key=value" line when the key matches, else NULL. */
static char *key_value(char *line, const char *key, char *tmp, size_t size) {
    snprintf(tmp, size, "%s", line);
    char *eq = strchr(tmp, '=');
    if (!eq) return NULL;
    *eq = 0;
    return strcasecmp(trim(tmp), key) == 0 ? trim(eq + 1) : NULL;
}

static void release(char **lines, int n) {
    for (int i = 0; i < n; i++) free(lines[i]);
}

int GetPrivateProfileString(const char *section, const char *key, const char *def, char *ret, int size, const char *file) {
    char *lines[MAXLINES], tmp[8192];
    int n = load(file, lines), in = 0;
    const char *found = NULL;
    for (int i = 0; i < n && !found; i++) {
        if (is_section(lines[i], NULL)) in = is_section(lines[i], section);
        else if (in) found = key_value(lines[i], key, tmp, sizeof tmp);
    }
    if (size > 0) {
        snprintf(ret, size, "%s", found ? found : (def ? def : ""));
        if (!found) { char *t = trim(ret); memmove(ret, t, strlen(t) + 1); }
    }
    release(lines, n);
    return size > 0 ? (int)strlen(ret) : 0;
}

static int write_entry(const char *section, const char *key, const char *value, const char *file) {
    char *lines[MAXLINES + 2], tmp[8192];
    int n = load(file, lines), start = -1, end = n, keyline = -1;
    for (int i = 0; i < n; i++) {
        if (is_section(lines[i], NULL)) {
            if (start >= 0) { end = i; break; }
            if (is_section(lines[i], section)) start = i;
        } else if (start >= 0 && key && keyline < 0 && key_value(lines[i], key, tmp, sizeof tmp)) keyline = i;
    }
    if (!key) {                                   /* remove the whole section */
        if (start >= 0) for (int i = start; i < end; i++) { free(lines[i]); lines[i] = NULL; }
    } else if (!value) {                          /* remove the key */
        if (keyline >= 0) { free(lines[keyline]); lines[keyline] = NULL; }
    } else {
        snprintf(tmp, sizeof tmp, "%s=%s", key, value);
        if (keyline >= 0) { free(lines[keyline]); lines[keyline] = strdup(tmp); }
        else {
            if (start < 0) { char head[8192]; snprintf(head, sizeof head, "[%s]", section); lines[n++] = strdup(head); end = n; }
            memmove(lines + end + 1, lines + end, (n - end) * sizeof(char *));
            lines[end] = strdup(tmp);
            n++;
        }
    }
    int ok = save(file, lines, n);
    release(lines, n);
    return ok;
}

int WritePrivateProfileString(const char *section, const char *key, const char *value, const char *file) {
    return section ? write_entry(section, key, value, file) : 0;
}

/* Also reached with whole-number zeros for key and value (DeletePrivateProfileSection):
 * only the low 32 bits are read to tell them from a pointer. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file) {
    if ((uint32_t)(uintptr_t)key == 0) key = NULL;
    if ((uint32_t)(uintptr_t)value == 0) value = NULL;
    return WritePrivateProfileString(section, key, value, file);
}
