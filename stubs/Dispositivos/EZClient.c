/*
 * Stand-in for the pump/tank-gauge controller's client library (C:\Valor5\Ezetec\EZClient.dll),
 * mapped to that name by Mono's dllmap in BriviLio.Valor.Comum.dll.config. There is no
 * controller here: the tanks and their readings are the lines of a text file, named by the
 * setting EZCLIENT_TANQUES (default EZClient.tanques in the current folder), one tank per line,
 * the line number being its ordinal and its ID:
 *   Numero;Nome;Produto;Capacidade;Volume;Temperatura;Nivel;VolumeAgua;NivelAgua
 * Only the calls the program makes (MedidorDeTanqueBP): logon/logoff, client type, date and
 * time, tank by ordinal, tank properties and the text of a result code.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define OK 0
#define ERRO_ARQUIVO 1
#define ERRO_TANQUE 2
#define ERRO_LOGON 3

typedef struct {
    int numero, produto;
    char nome[64];
    double capacidade, volume, temperatura, nivel, volumeAgua, nivelAgua;
} Tanque;

static int conectado;

/* Reads the line of the tank whose ordinal is given (1 = first). */
static int ler_tanque(int ordinal, Tanque *t)
{
    const char *arquivo = getenv("EZCLIENT_TANQUES");
    char linha[512];
    int n = 0;
    FILE *f = fopen(arquivo && *arquivo ? arquivo : "EZClient.tanques", "r");
    if (!f) return ERRO_ARQUIVO;
    while (fgets(linha, sizeof linha, f)) {
        if (linha[0] == '#' || linha[0] == '\n' || linha[0] == '\r') continue;
        if (++n != ordinal) continue;
        memset(t, 0, sizeof *t);
        sscanf(linha, "%d;%63[^;];%d;%lf;%lf;%lf;%lf;%lf;%lf", &t->numero, t->nome, &t->produto,
               &t->capacidade, &t->volume, &t->temperatura, &t->nivel, &t->volumeAgua, &t->nivelAgua);
        fclose(f);
        return OK;
    }
    fclose(f);
    return ERRO_TANQUE;
}

/* A BSTR as Mono frees it: a 4-byte length in bytes, then the UTF-16 text (ASCII here). */
static uint16_t *bstr(const char *s)
{
    size_t n = strlen(s), i;
    uint32_t *p = malloc(4 + (n + 1) * 2);
    uint16_t *c = (uint16_t *)(p + 1);
    *p = (uint32_t)(n * 2);
    for (i = 0; i <= n; i++) c[i] = (unsigned char)s[i];
    return c;
}

int ClientLogonEx(int ClientID, short ClientType, const uint16_t *Server, short CallPortNo, short EventsPortNo,
                  int CallTimeout, int EventHandle, void *hWnd, int wMsg)
{
    conectado = 1;
    return OK;
}

int ClientLogoff(void)
{
    if (!conectado) return ERRO_LOGON;
    conectado = 0;
    return OK;
}

int SetClientType(int ClientKey) { return conectado ? OK : ERRO_LOGON; }

int SetDateTime(double DateTime) { return conectado ? OK : ERRO_LOGON; }

char *ResultString(int Res)
{
    const char *texto = Res == OK ? "OK"
        : Res == ERRO_ARQUIVO ? "Tank file (EZCLIENT_TANQUES) not found"
        : Res == ERRO_TANQUE ? "Tank not found"
        : Res == ERRO_LOGON ? "Client not logged on" : "Unknown result";
    return strdup(texto);
}

int GetTankByOrdinal(int Index, int *ID)
{
    Tanque t;
    int res = conectado ? ler_tanque(Index, &t) : ERRO_LOGON;
    if (res == OK) *ID = Index;
    return res;
}

int GetTankPropertiesEx(int ID, int *Number, uint16_t **Name, int *GradeID, short *Type, double *Capacity,
                        double *Diameter, double *TheoVolume, double *GaugeVolume, double *GaugeTCVolume,
                        double *GaugeUllage, double *GaugeTemperature, double *GaugeLevel,
                        double *GaugeWaterVolume, double *GaugeWaterLevel, int *GaugeID, short *ProbeNo,
                        int *GaugeAlarmsMask)
{
    Tanque t;
    int res = conectado ? ler_tanque(ID, &t) : ERRO_LOGON;
    if (res != OK) return res;
    *Number = t.numero;
    *Name = bstr(t.nome);
    *GradeID = t.produto;
    *Type = 0;
    *Capacity = t.capacidade;
    *Diameter = 0;
    *TheoVolume = t.volume;
    *GaugeVolume = t.volume;
    *GaugeTCVolume = t.volume;
    *GaugeUllage = t.capacidade - t.volume;
    *GaugeTemperature = t.temperatura;
    *GaugeLevel = t.nivel;
    *GaugeWaterVolume = t.volumeAgua;
    *GaugeWaterLevel = t.nivelAgua;
    *GaugeID = ID;
    *ProbeNo = (short)ID;
    *GaugeAlarmsMask = 0;
    return OK;
}
