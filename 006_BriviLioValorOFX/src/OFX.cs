/*
 * Models an OFX bank statement response as nested plain classes. Root holds OFX, which splits into
 * a sign-on branch (server status, timestamps, institution) and a banking branch that runs through
 * the transaction response to the account, the transaction list and the ledger balance. Every leaf
 * value, including dates and amounts, is kept as a string, so parsing and validation fall to the
 * caller.
 */
namespace BriviLio.Valor.OFX {
    using System.Collections.Generic;
    using System.Xml.Serialization;

    public class STATUS {
        public string CODE { get; set; }
        public string SEVERITY { get; set; }
    }

    public class FI {
        public string ORG { get; set; }
        public string FID { get; set; }
    }

    public class SONRS {
        public STATUS STATUS { get; set; }
        public string DTSERVER { get; set; }
        public string LANGUAGE { get; set; }
        public string DTACCTUP { get; set; }
        public FI FI { get; set; }
    }

    public class SIGNONMSGSRSV1 {
        public SONRS SONRS { get; set; }
    }

    /// <summary>
    /// STATUS2 has the same two properties as STATUS but is a separate type; STMTTRNRS uses it
    /// under the property name STATUS.
    /// </summary>
    public class STATUS2 {
        public string CODE { get; set; }
        public string SEVERITY { get; set; }
    }

    public class BANKTRANLIST {
        public string DTSTART { get; set; }
        public string DTEND { get; set; }
        /// <summary>
        /// Each statement transaction is one list entry. The property has no initializer, so it is
        /// null until set and callers must check it before iterating.
        /// </summary>
        public List<STMTTRN> STMTTRN { get; set; }
    }

    public class LEDGERBAL {
        public string BALAMT { get; set; }
        public string DTASOF { get; set; }
    }

    public class STMTTRN {
        public string TRNTYPE { get; set; }
        public string DTPOSTED { get; set; }
        /// <summary>
        /// The amount stays as text, so its sign and decimal format are whatever the source holds.
        /// </summary>
        public string TRNAMT { get; set; }
        public string FITID { get; set; }
        public string CHECKNUM { get; set; }
        public string REFNUM { get; set; }
        public string MEMO { get; set; }
    }

    public class BANKACCTFROM {
        public string BANKID { get; set; }
        public string ACCTID { get; set; }
        public string ACCTTYPE { get; set; }
    }

    public class STMTRS {
        public string CURDEF { get; set; }
        public BANKACCTFROM BANKACCTFROM { get; set; }
        public BANKTRANLIST BANKTRANLIST { get; set; }
        public LEDGERBAL LEDGERBAL { get; set; }
    }

    public class STMTTRNRS {
        public string TRNUID { get; set; }
        public STATUS2 STATUS { get; set; }
        public STMTRS STMTRS { get; set; }
    }

    public class BANKMSGSRSV1 {
        public STMTTRNRS STMTTRNRS { get; set; }
    }

    public class OFX {
        public SIGNONMSGSRSV1 SIGNONMSGSRSV1 { get; set; }
        public BANKMSGSRSV1 BANKMSGSRSV1 { get; set; }
    }

    public class Root {
        public OFX OFX { get; set; }
    }
}
