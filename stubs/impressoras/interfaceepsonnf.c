/* Stand-in for Epson's InterfaceEpsonNF.dll (EpsonNF): answers 1 (success) and appends each call to the printer file. */
#include "impressora.h"
#define D "InterfaceEpsonNF"
int IniciaPorta(char *porta) { return anotar(1, D, "IniciaPorta %s", um_por_caractere(porta)); }
int FechaPorta(void) { return anotar(1, D, "FechaPorta"); }
int ImprimeTexto(char *texto) { return anotar(1, D, "ImprimeTexto %s", um_por_caractere(texto)); }
int ImprimeTextoTag(char *texto) { return anotar(1, D, "ImprimeTextoTag %s", um_por_caractere(texto)); }
int FormataTX(char *texto, int letra, int italico, int sublinhado, int expandido, int enfatizado) { return anotar(1, D, "FormataTX letra=%d italico=%d sublinhado=%d expandido=%d enfatizado=%d %s", letra, italico, sublinhado, expandido, enfatizado, um_por_caractere(texto)); }
int ImprimeCodigoQRCODE(int restauracao, int modulo, int tipo, int versao, int modo, char *codigo) { return anotar(1, D, "ImprimeCodigoQRCODE %d %d %d %d %d %s", restauracao, modulo, tipo, versao, modo, um_por_caractere(codigo)); }
int ComandoTX(char *comando, int tamanho) { return anotar(1, D, "ComandoTX %d %s", tamanho, um_por_caractere(comando)); }
int AcionaGuilhotina(int tipo) { return anotar(1, D, "AcionaGuilhotina %d", tipo); }
int ConfiguraCodigoBarras(int altura, int largura, int hri, int fonte, int margem) { return anotar(1, D, "ConfiguraCodigoBarras %d %d %d %d %d", altura, largura, hri, fonte, margem); }
int ImprimeCodigoBarrasCODE39(char *codigo) { return anotar(1, D, "ImprimeCodigoBarrasCODE39 %s", um_por_caractere(codigo)); }
int ImprimeCodigoBarrasEAN13(char *codigo) { return anotar(1, D, "ImprimeCodigoBarrasEAN13 %s", um_por_caractere(codigo)); }
int ImprimeBmpEspecial(char *arquivo, int x, int y, int angulo) { return anotar(1, D, "ImprimeBmpEspecial %d %d %d %s", x, y, angulo, um_por_caractere(arquivo)); }
int GerarQRCodeArquivo(char *arquivo, char *dados) { return anotar(1, D, "GerarQRCodeArquivo %s %s", um_por_caractere(arquivo), um_por_caractere(dados)); }
