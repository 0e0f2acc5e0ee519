// Stands in for the fiscal-document library: the shared enumerations (states, environment,
// document model) that the callers name. Only the members they use are here.
using System.Xml.Serialization;

namespace DFe.Classes.Entidades
{
    /// <summary>
    /// Brazilian states by their IBGE code (the callers pass CdUfIBGE). In XML an element of this
    /// type is written as the state's abbreviation (UFIni, UFFim, UF); numeric fields (cUF, cOrgao)
    /// write the code itself.
    /// </summary>
    public enum Estado
    {
        RO = 11, AC = 12, AM = 13, RR = 14, PA = 15, AP = 16, TO = 17,
        MA = 21, PI = 22, CE = 23, RN = 24, PB = 25, PE = 26, AL = 27, SE = 28, BA = 29,
        MG = 31, ES = 32, RJ = 33, SP = 35,
        PR = 41, SC = 42, RS = 43,
        MS = 50, MT = 51, GO = 52, DF = 53,
        AN = 91
    }
}

namespace DFe.Classes.Flags
{
    public enum TipoAmbiente
    {
        [XmlEnum("1")] Producao = 1,
        [XmlEnum("2")] Homologacao = 2
    }

    public enum ModeloDocumento
    {
        [XmlEnum("58")] MDFe = 58
    }
}
