// Tests of the 005 BradeRix web client: an order goes up through the static facade to the order
// service stand-in (stubs/BradeRixService, hosted in this process) and comes back by GetOrder.
using System;
using System.Data;
using System.ServiceModel;
using BradeRix.StandIn;
using Xunit;
using Client = CALRONOR.BradeRix.WebClient.BradeRixWebClient;

namespace BradeRixWebClient.Tests
{
    public class UploadOrderTests
    {
        const string User = "heng9admin", Password = "123456";

        [Fact]
        public void UploadedOrderComesBackByGetOrderAndUsesOneUpload()
        {
            ServiceHost host = BradeRixService.Start("http://127.0.0.1:18081/BradeRixService.asmx", null);
            try
            {
                // The starting balance is 5, and the last assertion expects 4, so a successful
                // upload must cost exactly one unit.
                BradeRixService.SetBalance(User, 5);
                DataSet sent = new DataSet();
                DataTable order = sent.Tables.Add("Order");
                foreach (string c in new[] { "BillCode", "CustAccountId", "PatientName", "Sex" }) order.Columns.Add(c);
                // Untyped columns are strings. Age and the two time columns are typed, so the
                // round trip must keep int and DateTime values too.
                order.Columns.Add("Age", typeof(int));
                order.Columns.Add("MenZhen");
                order.Columns.Add("Doctor");
                order.Columns.Add("SongMoTime", typeof(DateTime));
                order.Columns.Add("SendTime", typeof(DateTime));
                order.Columns.Add("Remark");
                order.Rows.Add("LL01T1", User, "张三", "男", 40, "城东诊所", "李医生", new DateTime(2026, 3, 2), new DateTime(2026, 3, 5), "加急");
                DataTable det = sent.Tables.Add("OrderDet");
                foreach (string c in new[] { "BillCode", "ToothCaption", "Positions", "Quantity", "ToothColor", "Remark", "MaterialBH", "ShangE", "XiaE" })
                    det.Columns.Add(c);
                // Both detail rows carry the order's BillCode, which ties them to the header row.
                det.Rows.Add("LL01T1", "烤瓷牙", "12|||", "1", "A2", "7", "1001", "", "");
                det.Rows.Add("LL01T1", "全冠", "|3||", "1", "A3", "7", "2001", "", "");

                // "000000" is the code the facade returns when an upload is accepted.
                Assert.Equal("000000", Client.UploadOrder(User, Password, sent));
                DataSet back = Client.GetOrder(User, Password, "LL01T1");

                foreach (string name in new[] { "Order", "OrderDet" })
                {
                    DataTable a = sent.Tables[name], b = back.Tables[name];
                    Assert.NotNull(b);
                    Assert.Equal(a.Rows.Count, b.Rows.Count);
                    // Rows are compared by position through ItemArray, so the service must return
                    // them in the order sent, with equal values and types.
                    for (int r = 0; r < a.Rows.Count; r++)
                        Assert.Equal(a.Rows[r].ItemArray, b.Rows[r].ItemArray);
                }
                // The balance comes back as a string: 5 minus one upload is "4".
                Assert.Equal("4", Client.GetMsgBalance(User, Password));
            }
            finally { host.Close(); }
        }
    }
}
