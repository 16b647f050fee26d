/* Stand-in for Daruma's DarumaFrameWork.dll (DarumaNF): answers 1 (success) and appends each call to the printer file. */
#include "impressora.h"
#define D "DarumaFrameWork"
int eAbrirGaveta_ECF_Daruma(void) { return anotar(1, D, "eAbrirGaveta_ECF"); }
int eBuscarPortaVelocidade_DUAL_DarumaFramework(void) { return anotar(1, D, "eBuscarPortaVelocidade_DUAL"); }
int eDefinirProduto_Daruma(char *produto) { return anotar(1, D, "eDefinirProduto %s", um_por_caractere(produto)); }
int eFecharSerial_Daruma(void) { return anotar(1, D, "eFecharSerial"); }
int iAcionarGaveta_DUAL_DarumaFramework(void) { return anotar(1, D, "iAcionarGaveta_DUAL"); }
int iConfigurarGuilhotina_DUAL_DarumaFramework(int habilitar, int linhas) { return anotar(1, D, "iConfigurarGuilhotina_DUAL %d %d", habilitar, linhas); }
int iImprimirBMP_DUAL_DarumaFramework(char *caminho) { return anotar(1, D, "iImprimirBMP_DUAL %s", um_por_caractere(caminho)); }
int iImprimirCodigoBarras_ECF_Daruma(char *tipo, char *largura, char *altura, char *imprimir_texto, char *codigo, char *orientacao, char *texto_livre) {
    return anotar(1, D, "iImprimirCodigoBarras_ECF %s %s %s %s %s %s %s", um_por_caractere(tipo), um_por_caractere(largura), um_por_caractere(altura),
                  um_por_caractere(imprimir_texto), um_por_caractere(codigo), um_por_caractere(orientacao), um_por_caractere(texto_livre));
}
int iImprimirTexto_DUAL_DarumaFramework(char *texto, int tamanho) { return anotar(1, D, "iImprimirTexto_DUAL %d %s", tamanho, um_por_caractere(texto)); }
int iRGAbrirIndice_ECF_Daruma(int indice) { return anotar(1, D, "iRGAbrirIndice_ECF %d", indice); }
int iRGFechar_ECF_Daruma(void) { return anotar(1, D, "iRGFechar_ECF"); }
int iRGImprimirTexto_ECF_Daruma(char *texto) { return anotar(1, D, "iRGImprimirTexto_ECF %s", um_por_caractere(texto)); }
