/* Stand-in for Bematech's MP2032.DLL (BematechNF): answers 1 (success) and appends each call to the printer file. */
#include "impressora.h"
#define D "MP2032"
int IniciaPorta(char *porta) { return anotar(1, D, "IniciaPorta %s", um_por_caractere(porta)); }
int FechaPorta(void) { return anotar(1, D, "FechaPorta"); }
int FormataTX(char *texto, int letra, int italico, int sublinhado, int expandido, int enfatizado) { return anotar(1, D, "FormataTX letra=%d italico=%d sublinhado=%d expandido=%d enfatizado=%d %s", letra, italico, sublinhado, expandido, enfatizado, um_por_caractere(texto)); }
int ConfiguraModeloImpressora(int modelo) { return anotar(1, D, "ConfiguraModeloImpressora %d", modelo); }
int ImprimeCodigoBarrasCODE93(char *codigo) { return anotar(1, D, "ImprimeCodigoBarrasCODE93 %s", um_por_caractere(codigo)); }
int ComandoTX(char *comando, int tamanho) { return anotar(1, D, "ComandoTX %d %s", tamanho, um_por_caractere(comando)); }
int ImprimeBitmap(char *nome, int modo) { return anotar(1, D, "ImprimeBitmap %d %s", modo, um_por_caractere(nome)); }
int AcionaGuilhotina(int modo) { return anotar(1, D, "AcionaGuilhotina %d", modo); }
int ConfiguraCodigoBarras(int altura, int largura, int posicao, int fonte, int margem) { return anotar(1, D, "ConfiguraCodigoBarras %d %d %d %d %d", altura, largura, posicao, fonte, margem); }
int ImprimeCodigoQRCODE(int correcao, int modulo, int tipo, int versao, int modo, char *codigo) { return anotar(1, D, "ImprimeCodigoQRCODE %d %d %d %d %d %s", correcao, modulo, tipo, versao, modo, um_por_caractere(codigo)); }
int ImprimeCodigoBarrasCODE39(char *codigo) { return anotar(1, D, "ImprimeCodigoBarrasCODE39 %s", um_por_caractere(codigo)); }
int ImprimeCodigoBarrasEAN13(char *codigo) { return anotar(1, D, "ImprimeCodigoBarrasEAN13 %s", um_por_caractere(codigo)); }
int PrinterReset(void) { return anotar(1, D, "PrinterReset"); }
int DefineDLBitmap(char *arquivo) { return anotar(1, D, "DefineDLBitmap %s", um_por_caractere(arquivo)); }
int PrintDLBitmap(int modo) { return anotar(1, D, "PrintDLBitmap %d", modo); }
