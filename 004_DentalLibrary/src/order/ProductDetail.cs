/*
 * Holds one order line as a name, foreign name, number, colour, material name, price and two
 * counts, each behind a get/set method pair. Numeric fields start at 0 and text fields at "", so
 * getters return no null unless a caller sets one. Lost positions are not stored;
 * getLostTeethPosition queries them through OrderDB on each call.
 */
using System;




namespace DentalLibrary.order
{
    public class ProductDetail
    {
        private String tName = "";
        private String productForeignName = "";
        private String tNo = "";
        private String tColor = "";
        private double productPrice=0;
        private String tMaterialName = "";
        private double TAmount=0;
        private double tMCount=0;
        /// <summary>
        /// Kept as text, unlike the numeric TAmount and tMCount, so callers get back exactly the
        /// string they set.
        /// </summary>
        private String postCount = "";

        public double getTAmount()
        {
            return TAmount;
        }
        public void setTAmount(double amount)
        {
            TAmount = amount;
        }
        public String getPostCount() {
            return postCount;
        }

        public void setPostCount(String postCount) {
            this.postCount = postCount;
        }

        public String getTName()
        {
            return tName;
        }

        public void setTName(String name)
        {
            tName = name;
        }

        public String getProductForeignName()
        {
            return productForeignName;
        }

        public void setProductForeignName(String productForeignName)
        {
            this.productForeignName = productForeignName;
        }

        public String getTNo()
        {
            return tNo;
        }

        public void setTNo(String no)
        {
            tNo = no;
        }

        /**
         * 获得缺失的牙齿位置, 从数据库中获得
         */
        public String getLostTeethPosition(ConnectionInit connInit, String orderId)
        {
            // A new OrderDB is built from connInit on every call and its result is returned
            // directly, so nothing on this object affects or caches the value.
            return new OrderDB(connInit).getLostTeethPositionByOrderId(orderId);
        }

        /**
         * get LostTeethPosition from front page
         * 
         * @param lostTeethPosition
         */
        public void setLostTeethPosition(String lostTeethPosition)
        {
        }

        public String getTColor()
        {
            return tColor;
        }

        public void setTColor(String color)
        {
            tColor = color;
        }

        /// <summary>
        /// Stored as given; no rounding or range check happens here.
        /// </summary>
        public void setProductPrice(double productPrice)
        {
            this.productPrice = productPrice;
        }

        public double getProductPrice()
        {
            return productPrice;
        }

        public String getTMaterialName()
        {
            return tMaterialName;
        }

        public void setTMaterialName(String materialName)
        {
            tMaterialName = materialName;
        }

        public double getTMCount()
        {
            return tMCount;
        }

        public void setTMCount(double count)
        {
            tMCount = count;
        }


    }
}
