/* Shared by the printer DLL stand-ins of this folder: each call is appended, as one line, to the "printer" file
 * ($IMPRESSORA_ARQUIVO, default impressora.txt in the current folder) and answered with the device's success code. */
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>

static int anotar(int retorno, const char *dll, const char *formato, ...) {
    const char *nome = getenv("IMPRESSORA_ARQUIVO");
    FILE *f = fopen(nome && *nome ? nome : "impressora.txt", "a");
    if (!f) return retorno;
    va_list args;
    va_start(args, formato);
    fprintf(f, "%s: ", dll);
    vfprintf(f, formato, args);
    fputc('\n', f);
    va_end(args);
    fclose(f);
    return retorno;
}

/* Mono hands a VB "ByVal String" over as UTF-8 and copies it back after the call reading as many bytes as the string
 * has characters, which fails on a multi-byte character. um_por_caractere() keeps a copy for the log line and leaves the buffer
 * with one byte per character ('?' for each non-ASCII one), so the copy-back works. */
static char copias[8][8192];
static int proxima;
__attribute__((unused)) static const char *um_por_caractere(char *s) {
    char *copia = copias[proxima++ % 8];
    snprintf(copia, sizeof copias[0], "%s", s ? s : "");
    if (s) {
        char *o = s;
        for (unsigned char *i = (unsigned char *)s; *i;) {
            if (*i < 0x80) { *o++ = (char)*i++; continue; }
            *o++ = '?';
            for (i++; (*i & 0xC0) == 0x80; i++) {}
        }
        *o = 0;
    }
    return copia;
}
