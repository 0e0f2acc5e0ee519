/*
 * Stand-in for the cash safe's library (C:\Valor5\Gunnebo\GCPlug.dll), mapped to that name by
 * Mono's dllmap in BriviLio.Valor.Comum.dll.config. There is no safe here: what the sale hands it
 * (the coupon opened, each item, price differences, the document closed, operations) is recorded,
 * one line per call, in the text file named by the setting GCPLUG_REGISTRO (default GCPlug.txt in
 * the current folder). Only the calls the program makes (NotaSaidaBP).
 */
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>

static int registrar(const char *formato, ...)
{
    const char *arquivo = getenv("GCPLUG_REGISTRO");
    va_list args;
    FILE *f = fopen(arquivo && *arquivo ? arquivo : "GCPlug.txt", "a");
    if (!f) return -1;
    va_start(args, formato);
    vfprintf(f, formato, args);
    va_end(args);
    fputc('\n', f);
    fclose(f);
    return 0;
}

int GATECASH_AbreCupom(int Codigo)
{
    return registrar("AbreCupom;%d", Codigo);
}

int GATECASH_VendeItemEx(int Sequencia, const char *Codigo, const char *Descricao, double Quantidade,
                         double ValorUnitario, int Unitario, int Escaneado)
{
    return registrar("VendeItemEx;%d;%s;%s;%.3f;%.2f;%d;%d", Sequencia, Codigo, Descricao, Quantidade,
                     ValorUnitario, Unitario != 0, Escaneado != 0);
}

int GATECASH_DiferencaItem(int Sequencia, double Diferenca)
{
    return registrar("DiferencaItem;%d;%.2f", Sequencia, Diferenca);
}

int GATECASH_FechaDocumento(void)
{
    return registrar("FechaDocumento");
}

int GATECASH_Operacao(const char *Operacao, const char *Complemento, double Valor)
{
    return registrar("Operacao;%s;%s;%.2f", Operacao, Complemento, Valor);
}
