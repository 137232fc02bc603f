// Stand-in for the payment gateway's SOAP web services, which can't be had here: wsVan.ProcessRequest,
// wsVault.SELECT_DATA and VTERM_REPORTING.VIEW_BANKCARD_TRANSACTION_DETAIL (document/literal, SOAP 1.1),
// on http://127.0.0.1:PORT/ (PORT = first argument, default 8088). Every answer is computed from the
// request; transactions and vault cards are kept in memory per MerchantID (any MerchantID/MerchantKey
// is accepted). gateway-data.xml beside the program holds the application profiles and a few vault
// cards that every merchant can use.
//
// Response codes (Response_v1.ResponseType):
//   ResponseIndicator "A" approved                        ResponseCode "000000"
//   ResponseIndicator "E" declined, the message says why (also an unknown reference)  ResponseCode "000001"
//   ResponseIndicator "X" error, not performed (voided or settled reference, malformed)  ResponseCode "000002"
//   ResponseIndicator "N" the batch had nothing to settle (batch not found)           ResponseCode "000003"
//   VanResponse_v1.ServerResponse.ResponseCode 0 = request handled, 1 = the VanRequest_v1 XML did not parse.
//   Approvals carry AVSResult "Y" and CVVResult "M"; a billing ZipCode "99999" gives AVSResult "N" and a
//   CVV "999" gives CVVResult "N", so that the void prompt can be tried.
// TransactionBase.TransactionType (mod 10): 1 sale, 2 auth, 3 capture by reference, 4 void, 5 force,
// 6 credit by reference, 7 credit. 3, 4 and 6 act on TransactionBase.VANReference.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Xml;
using NorvaRen.Client;
using NorvaRen.VAN;
using R = NorvaRen.Client.Response_v1;

class Tx
{
    public string Mid, Ref, Auth, Card, Exp, Date, Status = "APPROVED", Batch, SettleDate, RecurringID;
    public int Type;
    public double Amount;
    public VanRequest_v1.CreditCardPaymentType P;
}

static class Gateway
{
    const string Soap = "http://schemas.xmlsoap.org/soap/envelope/";
    static readonly XmlDocument data = new XmlDocument();
    static readonly List<Tx> txs = new List<Tx>();
    static readonly Dictionary<string, string> vault = new Dictionary<string, string>(); // "MerchantID/GUID" -> "number|MMYY"
    static readonly HashSet<string> vaultOnly = new HashSet<string>(); // merchants opened by VaultAccount
    static readonly Random rnd = new Random();

    static void Main(string[] args)
    {
        data.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "gateway-data.xml"));
        HttpListener l = new HttpListener();
        l.Prefixes.Add("http://127.0.0.1:" + (args.Length > 0 ? args[0] : "8088") + "/");
        l.Start();
        Console.WriteLine("Gateway stand-in listening on " + l.Prefixes.First());
        while (true)
        {
            HttpListenerContext c = l.GetContext();
            string reply;
            try { reply = Answer(new StreamReader(c.Request.InputStream).ReadToEnd()); c.Response.StatusCode = 200; }
            catch (Exception e)
            {
                Console.Error.WriteLine(e.Message);
                c.Response.StatusCode = 500;
                reply = Envelope(w => { w.WriteStartElement("soap", "Fault", Soap); w.WriteElementString("faultcode", "soap:Server"); w.WriteElementString("faultstring", e.Message); });
            }
            byte[] b = Encoding.UTF8.GetBytes(reply);
            c.Response.ContentType = "text/xml; charset=utf-8";
            c.Response.ContentLength64 = b.Length;
            c.Response.OutputStream.Write(b, 0, b.Length);
            c.Response.Close();
        }
    }

    // Answers in the namespace it is asked in; the arguments are read in order.
    static string Answer(string body)
    {
        XmlDocument d = new XmlDocument();
        d.LoadXml(body);
        XmlElement op = d.GetElementsByTagName("Body", Soap)[0].ChildNodes.OfType<XmlElement>().First();
        string[] a = op.ChildNodes.OfType<XmlElement>().Select(e => e.InnerText).ToArray();
        Action<XmlWriter> result;
        switch (op.LocalName)
        {
            case "ProcessRequest":
                string s = HttpUtility.UrlEncode(Process(a[0]).ToXml());
                result = w => w.WriteString(s);
                break;
            case "SELECT_DATA":
                string card = Card(a[0], a[2]) ?? "";
                result = w => w.WriteString(card);
                break;
            case "VIEW_BANKCARD_TRANSACTION_DETAIL":
                DataSet ds = Detail(a[0], a[2]);
                result = w => { ds.WriteXmlSchema(w); ds.WriteXml(w, XmlWriteMode.DiffGram); };
                break;
            default:
                throw new InvalidOperationException("Unknown operation " + op.LocalName);
        }
        return Envelope(w => { w.WriteStartElement(op.LocalName + "Response", op.NamespaceURI); w.WriteStartElement(op.LocalName + "Result", op.NamespaceURI); result(w); });
    }

    static string Envelope(Action<XmlWriter> body)
    {
        StringBuilder sb = new StringBuilder();
        using (XmlWriter w = XmlWriter.Create(sb, new XmlWriterSettings { OmitXmlDeclaration = true }))
        {
            w.WriteStartElement("soap", "Envelope", Soap);
            w.WriteStartElement("soap", "Body", Soap);
            body(w);
            w.WriteEndDocument();
        }
        return sb.ToString();
    }

    static VanResponse_v1 Process(string xml)
    {
        VanResponse_v1 r = new VanResponse_v1();
        VanRequest_v1 q;
        try { q = VanRequest_v1.FromXml(xml); }
        catch (Exception e) { r.ServerResponse.ResponseCode = 1; r.ServerResponse.ResponseMessage = e.Message; return r; }
        r.ServerResponse.ResponseMessage = "OK";
        if (q.ApplicationProfile != null) r.ApplicationProfileResponse = Profile(q.ApplicationProfile.Application);
        if (q.CreditCardPayments != null) r.Response.PaymentResponses = q.CreditCardPayments.Select(Pay).ToArray();
        if (q.VaultProcess != null)
        {
            Request_v1.VaultOperationType vo = q.VaultProcess.VaultOperation;
            r.Response.VaultResponse = vo == null || vo.VaultStorage == null ? new R.VaultResponseType { Response = Resp("X", "No vault operation") }
                : Vault(Mid(vo.Merchant), vo.VaultStorage.Service, vo.VaultStorage.GUID, q.VaultProcess.Data);
        }
        if (q.Batch != null) r.Response.BatchResponse = Settle(q.Batch);
        if (q.TransactionStatusQueries != null) r.Response.TransactionStatusQueryResponses = q.TransactionStatusQueries.Select(Status).ToArray();
        if (q.RecurringStatusQueries != null) r.Response.RecurringStatusQueryResponses = q.RecurringStatusQueries.Select(Recurring).ToArray();
        if (q.VaultAccount != null)
        {
            Request_v1.MerchantType m = new Request_v1.MerchantType { MerchantID = rnd.Next(100000, 999999) + "" + rnd.Next(100000, 999999), MerchantKey = NewRef() };
            vaultOnly.Add(m.MerchantID);
            r.Response.VaultAccountResponse = new R.VaultAccountResponseType { Response = Resp("A", "VAULT ACCOUNT OPENED"), VaultAccount = q.VaultAccount, Merchant = m };
        }
        if (q.AccountQuery != null)
        {
            R.AccountQueryResponseType a = r.Response.AccountQueryResponse = new R.AccountQueryResponseType();
            if (q.AccountQuery.Merchant == null) { a.Response = Resp("X", "No merchant"); return r; }
            a.Response = Resp("A", "ACCOUNT ACTIVE");
            a.Merchant = new Request_v1.MerchantType { MerchantID = q.AccountQuery.Merchant.MerchantID };
            a.Services = vaultOnly.Contains(a.Merchant.MerchantID) ? new[] { "VAULT" } : new[] { "BANKCARD", "VAULT" };
            a.Active = true;
        }
        return r;
    }

    static VanResponse_v1.ApplicationProfileResposeType Profile(Request_v1.ApplicationType app)
    {
        XmlElement e = data.DocumentElement.SelectNodes("Application").Cast<XmlElement>().FirstOrDefault(x => app != null && x.GetAttribute("ID") == app.ApplicationID);
        if (e == null) return null;
        return new VanResponse_v1.ApplicationProfileResposeType { Application = app, ApplicationName = e.GetAttribute("Name"), Logo = e.GetAttribute("Logo"), Settings = e.GetAttribute("Settings") };
    }

    static R.PaymentResponseType Pay(VanRequest_v1.CreditCardPaymentType p)
    {
        R.PaymentResponseType pr = new R.PaymentResponseType();
        Request_v1.TransactionBaseType tb = p.TransactionBase = p.TransactionBase ?? new Request_v1.TransactionBaseType();
        pr.TransactionResponse.TransactionID = tb.TransactionID;
        pr.TransactionResponse.Reference1 = tb.Reference1;
        if (p.Customer != null) pr.Customer = p.Customer;
        string m = Mid(p.Merchant), card = null, exp = null, why = null;
        int type;
        int.TryParse(tb.TransactionType, out type);
        type %= 10;
        Tx orig = null;
        if (type == 3 || type == 4 || type == 6)
        {
            orig = txs.FirstOrDefault(x => x.Mid == m && x.Ref == tb.VANReference);
            if (orig == null || orig.Status != "APPROVED" || (type == 4 && orig.Batch != null))
                return Fail(pr, orig == null ? "E" : "X", orig == null ? "DECLINED: VANReference not found" : orig.Batch != null ? "Transaction already settled" : "Transaction was voided");
            card = orig.Card;
            exp = orig.Exp;
            if (type != 4 && tb.Amount <= 0) why = "Invalid amount";
        }
        else if (type < 1 || type > 7) return Fail(pr, "X", "Unknown TransactionType");
        else
        {
            string track = p.ExternalDevice != null ? p.ExternalDevice.Data : p.TrackData;
            Match t = Regex.Match(track ?? "", @"B(\d{12,19})\^[^^]*\^(\d\d)(\d\d)");
            if (!t.Success) t = Regex.Match(track ?? "", @";(\d{12,19})=(\d\d)(\d\d)");
            string stored = p.VaultStorage != null ? Card(m, p.VaultStorage.GUID) : null;
            if (t.Success) { card = t.Groups[1].Value; exp = t.Groups[3].Value + t.Groups[2].Value; }
            else if (!string.IsNullOrEmpty(p.CardNumber)) { card = p.CardNumber; exp = p.CardExpirationDate; }
            else if (stored != null) { card = stored.Split('|')[0]; exp = stored.Substring(card.Length).TrimStart('|'); }
            else return Fail(pr, "X", "No card data");
            why = !Luhn(card) ? "Invalid card number" : Expired(exp) ? "Card expired or bad expiration date" : tb.Amount <= 0 ? "Invalid amount" : null;
        }
        if (why != null) return Fail(pr, "E", "DECLINED: " + why);
        Tx n = new Tx { Mid = m, Ref = NewRef(), Auth = rnd.Next(100000, 999999).ToString(), Card = card, Exp = exp, Type = type, Amount = type == 4 ? orig.Amount : tb.Amount, P = p, Date = DateTime.Now.ToString("MM/dd/yyyy HH:mm:ss") };
        if (type == 4) orig.Status = "VOIDED";
        if (p.Recurring != null) pr.RecurringResponse = new R.RecurringResponseType { RecurringID = n.RecurringID = NewRef() };
        txs.Add(n);
        pr.TransactionResponse = TxResponse(n);
        pr.TransactionResponse.AVSResult = p.Customer != null && p.Customer.Address != null && p.Customer.Address.ZipCode == "99999" ? "N" : "Y";
        pr.TransactionResponse.CVVResult = p.CVV == "999" ? "N" : "M";
        pr.Response = Resp("A", "APPROVED");
        if (p.VaultStorage != null) pr.VaultResponse = Vault(m, p.VaultStorage.Service, p.VaultStorage.GUID, card + "|" + exp);
        return pr;
    }

    static R.PaymentResponseType Fail(R.PaymentResponseType pr, string indicator, string message)
    {
        pr.Response = Resp(indicator, message);
        return pr;
    }

    // CREATE stores data under a new GUID; UPDATE replaces the stored data (when data is given); RETRIEVE reads it.
    static R.VaultResponseType Vault(string m, Request_v1.VaultStorageType.VaultServiceType service, string guid, string d)
    {
        R.VaultResponseType v = new R.VaultResponseType();
        string old = service == Request_v1.VaultStorageType.VaultServiceType.CREATE ? null : Card(m, guid);
        if (service == Request_v1.VaultStorageType.VaultServiceType.CREATE) guid = Guid.NewGuid().ToString();
        else if (old == null) { v.Response = Resp("X", "GUID not found"); return v; }
        if (service == Request_v1.VaultStorageType.VaultServiceType.RETRIEVE || string.IsNullOrEmpty(d)) d = old;
        if (d == null || !d.Contains("|")) { v.Response = Resp("X", "No data to store"); return v; }
        vault[m + "/" + guid] = d;
        string[] c = d.Split('|');
        v.GUID = guid;
        v.Last4 = Last4(c[0]);
        v.ExpirationDate = c[1];
        v.Response = Resp("A", "VAULT " + service);
        return v;
    }

    static R.BatchResponseType Settle(Request_v1.BatchType b)
    {
        string m = Mid(b.Merchant);
        R.BatchResponseType r = new R.BatchResponseType { BatchPayment = b.BatchPayment };
        List<Tx> open = txs.Where(x => x.Mid == m && x.Status == "APPROVED" && x.Batch == null && x.Type != 2 && x.Type != 4).ToList();
        if (open.Count == 0) { r.Response = Resp("N", "No transactions to settle"); return r; }
        r.BatchReference = NewRef();
        foreach (Tx x in open) { x.Batch = r.BatchReference; x.SettleDate = DateTime.Now.ToString("MM/dd/yyyy"); }
        r.BatchNumber = txs.Where(x => x.Mid == m && x.Batch != null).Select(x => x.Batch).Distinct().Count().ToString();
        r.Count = open.Count;
        r.Net = Math.Round(open.Sum(x => x.Type >= 6 ? -x.Amount : x.Amount), 2);
        r.Response = Resp("A", "BATCH SETTLED");
        return r;
    }

    static R.TransactionStatusQueryResponseType Status(Request_v1.TransactionStatusQueryType q)
    {
        R.TransactionStatusQueryResponseType r = new R.TransactionStatusQueryResponseType();
        Tx x = txs.LastOrDefault(t => t.Mid == Mid(q.Merchant) && t.P.TransactionBase.TransactionID == q.TransactionID);
        if (x == null) { r.Response = Resp("X", "Transaction not found"); return r; }
        r.Response = Resp("A", x.Status);
        r.TransactionResponse = TxResponse(x);
        r.TransactionSettlementStatus = Settlement(x);
        if (x.P.Customer != null) r.Customer = x.P.Customer;
        return r;
    }

    static R.RecurringStatusQueryResponseType Recurring(Request_v1.RecurringStatusQueryType q)
    {
        List<Tx> l = txs.Where(t => t.Mid == Mid(q.Merchant) && t.RecurringID != null && t.RecurringID == q.RecurringID).ToList();
        if (l.Count == 0) return new R.RecurringStatusQueryResponseType { Responses = new[] { Resp("X", "RecurringID not found") } };
        return new R.RecurringStatusQueryResponseType
        {
            Responses = l.Select(t => Resp("A", t.Status)).ToArray(),
            TransactionResponses = l.Select(TxResponse).ToArray(),
            TransactionSettlementStatuses = l.Select(Settlement).ToArray(),
            Customers = l.Select(t => t.P.Customer ?? new Request_v1.PersonType()).ToArray()
        };
    }

    static R.TransactionResponseType TxResponse(Tx x)
    {
        return new R.TransactionResponseType { AuthCode = x.Auth, VANReference = x.Ref, TransactionID = x.P.TransactionBase.TransactionID, Reference1 = x.P.TransactionBase.Reference1, Last4 = Last4(x.Card), Amount = x.Amount, TransactionDate = x.Date };
    }

    static R.TransactionSettlementStatusType Settlement(Tx x)
    {
        return new R.TransactionSettlementStatusType { TransactionType = x.Type.ToString(), SettlementType = x.Status == "VOIDED" ? "VOIDED" : x.Batch != null ? "SETTLED" : "UNSETTLED", SettlementDate = x.SettleDate, BatchReference = x.Batch };
    }

    // The first table holds the referenced transaction's row (none for an unknown reference).
    static DataSet Detail(string m, string reference)
    {
        DataSet ds = new DataSet("NewDataSet");
        DataTable t = ds.Tables.Add("Table");
        foreach (string c in "cardnumber card_exp_date name country address city zip email_addr telephone fax state order_number customer_number".Split(' ')) t.Columns.Add(c);
        foreach (string c in "tax_amount shipping_amount total_amount".Split(' ')) t.Columns.Add(c, typeof(double));
        Tx x = txs.FirstOrDefault(y => y.Mid == m && y.Ref == reference);
        if (x == null) return ds;
        Request_v1.PersonType p = x.P.Customer ?? new Request_v1.PersonType();
        Request_v1.Level2Type l2 = x.P.Level2 ?? (x.P.Level3 != null ? x.P.Level3.Level2 : null);
        Request_v1.AddressType a = p.Address ?? new Request_v1.AddressType();
        string name = p.Name == null ? "" : (p.Name.FirstName + " " + p.Name.LastName).Trim();
        t.Rows.Add(new string('X', x.Card.Length - 4) + Last4(x.Card), x.Exp, name, a.Country, a.AddressLine1, a.City, a.ZipCode, a.EmailAddress, a.Telephone, a.Fax, a.State,
            x.P.TransactionBase.Reference1, l2 != null ? l2.CustomerNumber : null, l2 != null ? (object)l2.TaxAmount : DBNull.Value,
            x.P.Level3 != null ? (object)x.P.Level3.ShippingAmount : DBNull.Value, x.Amount);
        return ds;
    }

    static string Card(string m, string guid)
    {
        string s;
        if (guid == null) return null;
        if (vault.TryGetValue(m + "/" + guid, out s)) return s;
        XmlElement e = data.DocumentElement.SelectNodes("Card").Cast<XmlElement>().FirstOrDefault(x => x.GetAttribute("GUID") == guid);
        return e == null ? null : e.GetAttribute("Data");
    }

    static bool Luhn(string n)
    {
        if (!Regex.IsMatch(n, @"^\d{12,19}$")) return false;
        int s = 0;
        for (int i = 0; i < n.Length; i++)
        {
            int d = (n[n.Length - 1 - i] - '0') * (i % 2 + 1);
            s += d > 9 ? d - 9 : d;
        }
        return s % 10 == 0;
    }

    // MMYY; a card is good through the last day of its month.
    static bool Expired(string e)
    {
        int mm, yy;
        return e == null || e.Length != 4 || !int.TryParse(e.Substring(0, 2), out mm) || !int.TryParse(e.Substring(2), out yy) || mm < 1 || mm > 12
            || new DateTime(2000 + yy, mm, 1).AddMonths(1) <= DateTime.Today;
    }

    static R.ResponseType Resp(string indicator, string message)
    {
        return new R.ResponseType { ResponseIndicator = indicator, ResponseCode = "0000" + "AEXN".IndexOf(indicator).ToString("D2"), ResponseMessage = message };
    }

    static string Mid(Request_v1.MerchantType m) { return m == null ? "" : m.MerchantID; }
    static string Last4(string n) { return n.Length > 4 ? n.Substring(n.Length - 4) : n; }
    static string NewRef() { return Guid.NewGuid().ToString("N").Substring(0, 12).ToUpper(); }
}
