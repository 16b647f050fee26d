/* Stand-in for Windows' ODBCCP32 SQLConfigDataSourceW (clsComputer.CriarDSN), which Linux lacks. ODBC_ADD_DSN (1)
 * writes the user DSN where Mono's registry keeps HKEY_CURRENT_USER\Software\ODBC\ODBC.INI\<DSN>
 * ($HOME/.mono/registry), with the driver and every KEY=value of the attribute list; TRUE on success. */
#include <ctype.h>
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>

/* UTF-16 (as Mono passes CharSet.Unicode) to UTF-8, up to the first NUL; returns the units read. */
static size_t utf8_de(const uint16_t *s, char *out, size_t n) {
    size_t i = 0, o = 0;
    for (; s[i]; i++) {
        uint32_t c = s[i];
        if (c >= 0xD800 && c < 0xDC00 && s[i + 1] >= 0xDC00 && s[i + 1] < 0xE000) c = 0x10000 + ((c - 0xD800) << 10) + (s[++i] - 0xDC00);
        if (o + 5 >= n) break;
        if (c < 0x80) out[o++] = (char)c;
        else if (c < 0x800) { out[o++] = 0xC0 | (c >> 6); out[o++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { out[o++] = 0xE0 | (c >> 12); out[o++] = 0x80 | ((c >> 6) & 0x3F); out[o++] = 0x80 | (c & 0x3F); }
        else { out[o++] = 0xF0 | (c >> 18); out[o++] = 0x80 | ((c >> 12) & 0x3F); out[o++] = 0x80 | ((c >> 6) & 0x3F); out[o++] = 0x80 | (c & 0x3F); }
    }
    out[o] = 0;
    return i;
}

static void xml(FILE *f, const char *s) {
    for (; *s; s++) {
        if (*s == '<') fputs("&lt;", f); else if (*s == '>') fputs("&gt;", f);
        else if (*s == '&') fputs("&amp;", f); else if (*s == '"') fputs("&quot;", f); else fputc(*s, f);
    }
}

static int criar_pastas(char *caminho) {
    for (char *p = caminho + 1; *p; p++) {
        if (*p != '/') continue;
        *p = 0;
        if (mkdir(caminho, 0755) != 0 && errno != EEXIST) return 0;
        *p = '/';
    }
    return mkdir(caminho, 0755) == 0 || errno == EEXIST;
}

int SQLConfigDataSourceW(void *hwnd, unsigned short request, const uint16_t *driver, const uint16_t *attributes) {
    (void)hwnd;
    if (request != 1 || driver == NULL || attributes == NULL) return 0;
    char pares[64][1024], nome_driver[1024], dsn[256] = "";
    int n = 0;
    utf8_de(driver, nome_driver, sizeof nome_driver);
    for (const uint16_t *a = attributes; *a && n < 64; n++) {
        a += utf8_de(a, pares[n], sizeof pares[n]) + 1;
        if (strncasecmp(pares[n], "DSN=", 4) == 0) snprintf(dsn, sizeof dsn, "%s", pares[n] + 4);
    }
    const char *home = getenv("HOME");
    if (dsn[0] == 0 || home == NULL || strchr(dsn, '/')) return 0;
    for (char *c = dsn; *c; c++) *c = (char)tolower((unsigned char)*c);
    char pasta[2048];
    snprintf(pasta, sizeof pasta, "%s/.mono/registry/CurrentUser/software/odbc/odbc.ini/%s", home, dsn);
    if (!criar_pastas(pasta)) return 0;
    strncat(pasta, "/values.xml", sizeof pasta - strlen(pasta) - 1);
    FILE *f = fopen(pasta, "w");
    if (!f) return 0;
    fputs("<values>\n<value name=\"Driver\"\ntype=\"string\">", f);
    xml(f, nome_driver);
    fputs("</value>\n", f);
    for (int i = 0; i < n; i++) {
        char *igual = strchr(pares[i], '=');
        if (!igual || strncasecmp(pares[i], "DSN=", 4) == 0) continue;
        *igual = 0;
        fputs("<value name=\"", f); xml(f, pares[i]); fputs("\"\ntype=\"string\">", f); xml(f, igual + 1); fputs("</value>\n", f);
    }
    fputs("</values>\n", f);
    return fclose(f) == 0;
}
