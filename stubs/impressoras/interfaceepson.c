/* Stand-in for Epson's InterfaceEpson.dll (EpsonNF's management report): answers 0 (the fiscal DLL's success)
 * and appends each call to the printer file. */
#include "impressora.h"
#define D "InterfaceEpson"
int EPSON_NaoFiscal_Abrir_Relatorio_Gerencial(char *numero) { return anotar(0, D, "Abrir_Relatorio_Gerencial %s", um_por_caractere(numero)); }
int EPSON_NaoFiscal_Fechar_Relatorio_Gerencial(int cortar) { return anotar(0, D, "Fechar_Relatorio_Gerencial cortar=%d", cortar); }
int EPSON_NaoFiscal_Imprimir_Linha(char *linha) { return anotar(0, D, "Imprimir_Linha %s", um_por_caractere(linha)); }
int EPSON_NaoFiscal_Imprimir_Codigo_Barras(int tipo, int altura, int largura, int posicao, int caracter, char *codigo) { return anotar(0, D, "Imprimir_Codigo_Barras %d %d %d %d %d %s", tipo, altura, largura, posicao, caracter, um_por_caractere(codigo)); }
