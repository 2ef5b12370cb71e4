/*
 * Holds order data behind instance properties whose backing fields are all static: ids, names,
 * dates, a product list, a box number, logo bytes, and the tooth-position and bridge arrays.
 * Because of that, every PrintOrderModel instance reads and writes the same single set of values.
 * Creating a new instance does not give a fresh order, and values from a previous order remain
 * until each property is set again. Code that fills one order and code that later reads it
 * therefore share state through this class, and setting only some properties leaves the rest
 * holding older data.
 */
using System.Collections.Generic;
using DentalLibrary;
namespace SydeDex
{
    public class PrintOrderModel
    {
        private static string Orderid;
        public string OrderId
        {
            set
            {
                Orderid = value;
            }
            get
            {
                return Orderid;
            }
        }
        private static string hospital;
        public string Hospital
        {
            set
            {
                hospital = value;
            }
            get
            {
                return hospital;
            }
        }
        private static string doctor;
        public string Doctor
        {
            set
            {
                doctor = value;
            }
            get
            {
                return doctor;
            }
        }
        private static string patient;
        public string Patient
        {
            set
            {
                patient = value;
            }
            get
            {
                return patient;
            }
        }
        /// <summary>
        /// The list is created once, when the class is first used, and every instance shares it.
        /// Adding items through any instance grows the same list, and those items stay across
        /// orders unless the list is cleared or the setter replaces it. Assigning null stores null,
        /// so later reads must handle that case.
        /// </summary>
        private static List<Product> product = new List<Product>();
        public List<Product> Product
        {
            set
            {
                product = value;
            }
            get
            {
                return product;
            }
        }
        private static string acceptDate;
        public string AcceptDate
        {
            set
            {
                acceptDate = value;
            }
            get
            {
                return acceptDate;
            }
        }
        private static string sendtime;
        public string Sendtime
        {
            set
            {
                sendtime = value;
            }
            get
            {
                return sendtime;
            }
        }
        private static string remark;
        public string Remark
        {
            set
            {
                remark = value;
            }
            get
            {
                return remark;
            }
        }
        private static string district;
        public string District
        {
            set
            {
                district = value;
            }
            get
            {
                return district;
            }
        }
        private static string sendman;
        public string Sendman
        {
            set
            {
                sendman = value;
            }
            get
            {
                return sendman;
            }
        }
        /// <summary>
        /// BoxNo starts at 0 and then keeps the last value set, because the field is shared across
        /// the whole process.
        /// </summary>
        private static int boxno = 0;
        public int BoxNo
        {
            set
            {
                boxno = value;
            }
            get
            {
                return boxno;
            }
        }
        private static string customnum;
        public string CustomNum
        {
            set
            {
                customnum = value;
            }
            get
            {
                return customnum;
            }
        }
        /// <summary>
        /// PrintdateTime, PlanDateTime and FinishDateTime are all strings, so their date format is
        /// chosen by whoever assigns them.
        /// </summary>
        private static string printdatetime;
        public string PrintdateTime
        {
            set
            {
                printdatetime = value;
            }
            get
            {
                return printdatetime;
            }
        }
        private static string operators;
        public string Operators
        {
            set
            {
                operators = value;
            }
            get
            {
                return operators;
            }
        }
        /// <summary>
        /// Logo stores the array reference it is given, not a copy. Any later change the caller
        /// makes to that array is therefore seen by every reader.
        /// </summary>
        private static byte[] logo;
        public byte[] Logo
        {
            set
            {
                logo = value;
            }
            get
            {
                return logo;
            }
        }
        /// <summary>
        /// AllCount and DXprice are strings rather than numbers. No arithmetic or formatting is
        /// done here, so callers supply the final text.
        /// </summary>
        private static string allCount;
        public string AllCount
        {
            set
            {
                allCount = value;
            }
            get
            {
                return allCount;
            }
        }
        /// <summary>
        /// Like Logo, ToothPosSum and Bridge keep the caller's array reference, shared by every
        /// instance. A null array is stored as it is.
        /// </summary>
        private static string[] toothPosSum;
        public string[] ToothPosSum
        {
            set
            {
                toothPosSum = value;
            }
            get
            {
                return toothPosSum;
            }
        }
        private static string dxprice;
        public string DXprice
        {
            set
            {
                dxprice = value;
            }
            get
            {
                return dxprice;
            }
        }
        private static string planDateTime;
        public string PlanDateTime
        {
            set
            {
                planDateTime = value;
            }
            get
            {
                return planDateTime;
            }
        }
        private static string finishDateTime;
        public string FinishDateTime
        {
            set
            {
                finishDateTime = value;
            }
            get
            {
                return finishDateTime;
            }
        }
        private static string[] bridge;
        public string[] Bridge
        {
            set
            {
                bridge = value;
            }
            get
            {
                return bridge;
            }
        }
    }
}
