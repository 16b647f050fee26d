/* Stand-in for Bematech's BEMAFI32.DLL (BematechNF's management report): answers 1 and appends each call. */
#include "impressora.h"
#define D "BEMAFI32"
int Bematech_FI_RelatorioGerencial(char *texto) { return anotar(1, D, "RelatorioGerencial %s", um_por_caractere(texto)); }
int Bematech_FI_FechaRelatorioGerencial(void) { return anotar(1, D, "FechaRelatorioGerencial"); }
int Bematech_FI_ConfiguraCodigoBarrasMFD(int altura, int largura, int posicao, int fonte, int margem) { return anotar(1, D, "ConfiguraCodigoBarrasMFD %d %d %d %d %d", altura, largura, posicao, fonte, margem); }
int Bematech_FI_CodigoBarrasCODE39MFD(char *codigo) { return anotar(1, D, "CodigoBarrasCODE39MFD %s", um_por_caractere(codigo)); }
