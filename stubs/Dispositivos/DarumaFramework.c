/*
 * Stand-in for the NFC-e printer's library (C:\Valor5\Daruma\DarumaFrameWork.dll), mapped to that
 * name by Mono's dllmap in BriviLio.Valor.Comum.dll.config. There is no printer here: the NFC-e
 * it is sent (the sale's XML file) is written, after a line naming the file and the options, to
 * the text file named by the setting DARUMA_IMPRESSAO (default DarumaFramework.prn in the current
 * folder). Only the call the program makes (NotaSaidaBP, DANFENFCe). Returns as the library
 * does: 1 printed, -1 error in the method.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

int iCFImprimir_NFCe_Daruma(const char *pszPathXMLVenda, const char *strPathRetornoWS, const char *pszLinkQrCode,
                            int iNumColunas, int iTipoNF)
{
    const char *arquivo = getenv("DARUMA_IMPRESSAO");
    char caminho[4096], bloco[4096], *c;
    size_t n;
    FILE *xml, *saida;

    if (!pszPathXMLVenda || strlen(pszPathXMLVenda) >= sizeof caminho) return -1;
    /* The program names the file the Windows way. */
    strcpy(caminho, pszPathXMLVenda);
    for (c = caminho; *c; c++)
        if (*c == '\\') *c = '/';
    xml = fopen(caminho, "rb");
    if (!xml) return -1;
    saida = fopen(arquivo && *arquivo ? arquivo : "DarumaFramework.prn", "ab");
    if (!saida) {
        fclose(xml);
        return -1;
    }
    fprintf(saida, "NFC-e %s colunas=%d tipo=%d\n", pszPathXMLVenda, iNumColunas, iTipoNF);
    while ((n = fread(bloco, 1, sizeof bloco, xml)) > 0)
        fwrite(bloco, 1, n, saida);
    fputc('\n', saida);
    fclose(xml);
    fclose(saida);
    return 1;
}
