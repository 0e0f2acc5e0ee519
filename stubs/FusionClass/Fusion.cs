// Stands in for the FusionClass pump-controller library (Fusion, FusionSale) as 002 calls it. The
// controller is a device, so this is a plain client: Connection(ip) opens TCP to ip on the port of the
// appSetting "FusionClass.Porta" (default 3011), and each call sends one line - the call's name and its
// inputs, separated by tabs - and reads one line back: its outputs, separated by tabs, the first being
// the call's result. Whatever plays the controller (a test, a device bridge) answers; nothing is made
// up here. For GetSale the reply fields are: sale id, date (yyyyMMdd), time (HHmmss), amount, unit
// price, volume, initial volume, pump, hose, payment info. Without that setting the port is taken from
// the environment variable FUSIONCLASS_PORTA (a test playing the controller on a free port).
using System;
using System.Configuration;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace FusionClass
{
    public class Fusion
    {
        private TcpClient _conexao;
        private StreamReader _leitor;
        private StreamWriter _escritor;

        /// <summary>Connects to the controller at ip; a failure shows in ConnectionStatus().</summary>
        public void Connection(string ip)
        {
            try
            {
                var porta = ConfigurationManager.AppSettings["FusionClass.Porta"];
                if (string.IsNullOrEmpty(porta)) porta = Environment.GetEnvironmentVariable("FUSIONCLASS_PORTA");
                _conexao = new TcpClient();
                _conexao.ReceiveTimeout = 10000;
                _conexao.Connect(ip, string.IsNullOrEmpty(porta) ? 3011 : int.Parse(porta));
                var fluxo = _conexao.GetStream();
                _leitor = new StreamReader(fluxo, Encoding.UTF8);
                _escritor = new StreamWriter(fluxo, new UTF8Encoding(false)) { NewLine = "\n", AutoFlush = true };
            }
            catch (SocketException)
            {
                _conexao = null;
            }
        }

        public bool ConnectionStatus()
        {
            return _conexao != null && _conexao.Connected;
        }

        public string SetPrice(int grade, int level, string price, ref string error, ref int errorCode)
        {
            var r = Pedir(3, "SetPrice", grade, level, price);
            error = r[1];
            errorCode = int.Parse(r[2]);
            return r[0];
        }

        public void ForecourtStatus(ref string status)
        {
            status = Pedir(1, "ForecourtStatus")[0];
        }

        public void GetDeliveryProgress(int pump, ref string amount, ref string authorized, ref string volume, ref string status, int hose)
        {
            var r = Pedir(4, "GetDeliveryProgress", pump, hose);
            amount = r[0];
            authorized = r[1];
            volume = r[2];
            status = r[3];
        }

        public int PumpAuthorization(int pump, int hose, ref string error)
        {
            var r = Pedir(2, "PumpAuthorization", pump, hose);
            error = r[1];
            return int.Parse(r[0]);
        }

        public int PumpDeAuthorization(int pump)
        {
            return int.Parse(Pedir(1, "PumpDeAuthorization", pump)[0]);
        }

        public int PumpClearPreset(int pump)
        {
            return int.Parse(Pedir(1, "PumpClearPreset", pump)[0]);
        }

        public int PumpPreset(int pump, string type, string value, int hose, int terminal)
        {
            return int.Parse(Pedir(1, "PumpPreset", pump, type, value, hose, terminal)[0]);
        }

        public void GetSale(int saleNumber, ref FusionSale sale)
        {
            sale = new FusionSale(Pedir(10, "GetSale", saleNumber));
        }

        private string[] Pedir(int campos, string chamada, params object[] entradas)
        {
            if (!ConnectionStatus()) throw new InvalidOperationException("Sem conexão com o controlador");
            var linha = new StringBuilder(chamada);
            foreach (var e in entradas) linha.Append('\t').Append(Convert.ToString(e, System.Globalization.CultureInfo.InvariantCulture));
            _escritor.WriteLine(linha.ToString());
            var resposta = _leitor.ReadLine();
            if (resposta == null) throw new IOException("O controlador fechou a conexão");
            var r = resposta.Split('\t');
            if (r.Length < campos) throw new InvalidDataException("Resposta incompleta do controlador para " + chamada + ": " + resposta);
            return r;
        }
    }

    /// <summary>One sale as the controller reported it (see GetSale).</summary>
    public class FusionSale
    {
        private readonly string[] _campos;

        public FusionSale()
        {
            _campos = new[] { "0", "", "", "0", "0", "0", "0", "0", "0", "" };
        }

        internal FusionSale(string[] campos)
        {
            _campos = campos;
        }

        public int GetSaleID() { return int.Parse(_campos[0]); }
        public string GetDateOfTransaction() { return _campos[1]; }
        public string GetTimeOfTransaction() { return _campos[2]; }
        public string GetAmount() { return _campos[3]; }
        public string GetPPU() { return _campos[4]; }
        public string GetVolume() { return _campos[5]; }
        public string GetInitialVolume() { return _campos[6]; }
        public int GetPumpNr() { return int.Parse(_campos[7]); }
        public int GetHoseNr() { return int.Parse(_campos[8]); }
        public string GetPaymentInfo() { return _campos[9]; }
    }
}
