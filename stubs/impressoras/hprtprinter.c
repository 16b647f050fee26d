/* Stand-in for HPRT's HprtPrinter.dll (ElginNF): answers 0 (success), hands out a printer handle (PrtSetCharacterSet
 * refuses any other) and appends each call to the printer file. Its strings are declared LPTStr, which Mono passes as
 * UTF-8. */
#include "impressora.h"
#define D "HprtPrinter"
static int impressora;
int PrtPrinterCreatorW(void **handle, const char *modelo) { *handle = &impressora; return anotar(0, D, "PrtPrinterCreator %s", modelo); }
int PrtPrinterDestroy(void *handle) { return anotar(handle ? 0 : -1, D, "PrtPrinterDestroy"); }
int PrtPortOpenW(void *handle, const char *porta) { return anotar(handle ? 0 : -1, D, "PrtPortOpen %s", porta); }
int PrtPortClose(void *handle) { return anotar(handle ? 0 : -1, D, "PrtPortClose"); }
int PrtPrintBarCodeW(void *handle, int tipo, const char *dados, int largura, int altura, int alinhamento, int hri) { return anotar(0, D, "PrtPrintBarCode %d %d %d %d %d %s", tipo, largura, altura, alinhamento, hri, dados); }
int PrtCutPaper(void *handle, int modo, int distancia) { return anotar(0, D, "PrtCutPaper %d %d", modo, distancia); }
int PrtSetTextBold(void *handle, int negrito) { return anotar(0, D, "PrtSetTextBold %d", negrito); }
int PrtPrintTextW(void *handle, const char *texto, int alinhamento, int atributo, int tamanho) { return anotar(0, D, "PrtPrintText alinhamento=%d atributo=%d tamanho=%d %s", alinhamento, atributo, tamanho, texto); }
int PrtSetTextPosition(void *handle, int posicao) { return anotar(0, D, "PrtSetTextPosition %d", posicao); }
int PrtDirectIO(void *handle, const unsigned char *escrita, int n, unsigned char *leitura, int m, int *lidos) { (void)leitura; (void)m; if (lidos) *lidos = 0; return anotar(0, D, "PrtDirectIO %d %.*s", n, n, (const char *)escrita); }
int PrtSetTextFont(void *handle, int fonte) { return anotar(0, D, "PrtSetTextFont %d", fonte); }
int PrtPrinterInitialize(void *handle) { return anotar(0, D, "PrtPrinterInitialize"); }
int PrtPrintSymbolW(void *handle, int tipo, const char *dados, int nivel, int largura, int altura, int alinhamento) { return anotar(0, D, "PrtPrintSymbol %d %d %d %d %d %s", tipo, nivel, largura, altura, alinhamento, dados); }
int PrtFeedLine(void *handle, int linhas) { return anotar(0, D, "PrtFeedLine %d", linhas); }
int PrtSetCharacterSet(void *handle, int conjunto) { return handle == &impressora ? anotar(0, D, "PrtSetCharacterSet %d", conjunto) : -1; }
