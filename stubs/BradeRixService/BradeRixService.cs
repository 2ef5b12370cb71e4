// Stand-in for the BradeRix order service (sign-in and billing service), for local runs and tests.
// Implements the 005 client's own contract; accounts and materials come from a data file, orders
// and upload allowances live in memory. The allowance starts unpaid (0): only SetBalance sets it.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Xml.Linq;
using CALRONOR.BradeRix.WebClient.BradeRixServiceReference;

namespace BradeRix.StandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple,
        IncludeExceptionDetailInFaults = true)]
    public class BradeRixService : BradeRixServiceSoap
    {
        public const string Ok = "000000", BadLogin = "100001", BadOrder = "100002", NoBalance = "100003";

        class Account { public string User, Password, Caption, Code; }

        static readonly object Gate = new object();
        static Dictionary<string, Account> accounts = new Dictionary<string, Account>();
        static List<string[]> materials = new List<string[]>();   // id, name, number
        static readonly Dictionary<string, int> balances = new Dictionary<string, int>();
        static readonly Dictionary<string, DataSet> orders = new Dictionary<string, DataSet>();

        /// <summary>Sets the paid upload allowance of an account (tests only; no network operation does this).</summary>
        public static void SetBalance(string user, int count) { lock (Gate) balances[user] = count; }

        /// <summary>Loads the data file (null: accounts.xml next to this assembly) and hosts the service at address.</summary>
        public static ServiceHost Start(string address, string dataFile)
        {
            Load(dataFile ?? Path.Combine(Path.GetDirectoryName(typeof(BradeRixService).Assembly.Location), "accounts.xml"));
            ServiceHost host = new ServiceHost(new BradeRixService());
            BasicHttpBinding binding = new BasicHttpBinding { MaxReceivedMessageSize = 10485760 };
            binding.ReaderQuotas.MaxStringContentLength = 10485760;
            host.AddServiceEndpoint(typeof(BradeRixServiceSoap), binding, address);
            host.Open();
            return host;
        }

        static void Load(string dataFile)
        {
            XElement root = XDocument.Load(dataFile).Root;
            lock (Gate)
            {
                accounts = root.Elements("Account").Select(a => new Account
                {
                    User = (string)a.Attribute("User"), Password = (string)a.Attribute("Password"),
                    Caption = (string)a.Attribute("Caption"), Code = (string)a.Attribute("Code")
                }).ToDictionary(a => a.User);
                materials = root.Elements("Material").Select(m => new[]
                    { (string)m.Attribute("ID"), (string)m.Attribute("Name"), (string)m.Attribute("BH") }).ToList();
            }
        }

        static Account Login(string user, string password)
        {
            Account a;
            lock (Gate) return user != null && accounts.TryGetValue(user, out a) && a.Password == password ? a : null;
        }

        public string Authentication(string userId, string password) { return Login(userId, password) != null ? Ok : BadLogin; }

        public string GetCustCaption(string userId, string password) { Account a = Login(userId, password); return a != null ? a.Caption : ""; }

        public string GetCustShiBieMa(string userId, string password) { Account a = Login(userId, password); return a != null ? a.Code : ""; }

        public string GetMsgBalance(string userId, string password)
        {
            if (Login(userId, password) == null) return "0";
            int n;
            lock (Gate) balances.TryGetValue(userId, out n);
            return n.ToString();
        }

        public DataTable GetToothMaterialInfo(string userId, string password)
        {
            DataTable t = new DataTable("Material");
            t.Columns.Add("ID", typeof(int));
            t.Columns.Add("MaterialName", typeof(string));
            t.Columns.Add("MaterialBH", typeof(string));
            if (Login(userId, password) != null)
                lock (Gate) foreach (string[] m in materials) t.Rows.Add(int.Parse(m[0]), m[1], m[2]);
            return t;
        }

        public string UploadOrder(string userId, string password, DataSet orderDataSet)
        {
            if (Login(userId, password) == null) return BadLogin;
            DataTable order = orderDataSet == null ? null : orderDataSet.Tables["Order"];
            if (order == null || orderDataSet.Tables["OrderDet"] == null || order.Rows.Count != 1
                || !order.Columns.Contains("BillCode") || !order.Columns.Contains("CustAccountId")
                || Convert.ToString(order.Rows[0]["CustAccountId"]) != userId)
                return BadOrder;
            string billCode = Convert.ToString(order.Rows[0]["BillCode"]);
            if (billCode == "") return BadOrder;
            lock (Gate)
            {
                int n;
                balances.TryGetValue(userId, out n);
                if (n <= 0) return NoBalance;
                balances[userId] = n - 1;
                orders[billCode] = orderDataSet.Copy();
            }
            return Ok;
        }

        public DataSet GetOrder(string userId, string password, string billCode)
        {
            DataSet ds;
            lock (Gate)
                if (Login(userId, password) != null && billCode != null && orders.TryGetValue(billCode, out ds)
                    && Convert.ToString(ds.Tables["Order"].Rows[0]["CustAccountId"]) == userId)
                    return ds.Copy();
            return new DataSet("NewDataSet");
        }
    }
}
