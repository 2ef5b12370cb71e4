using System;


namespace DentalLibrary.order
{
	/// <summary>
	/// Summary description for OrderDetail.
	/// </summary>
	public class OrderDetail
	{
		private  String orderId="";
		private  String orderNo="";
		private  String orderCustomerNo="";
		private  String orderArea="";
		private  String orderHospital="";
		private  String orderDoctor="";
		private  String orderPatient="";
		/// <summary>
		/// The DateTime fields hold DateTime.MinValue until they are set.
		/// </summary>
		private  DateTime orderAcceptTime;
		/// <summary>
		/// Finish code 1 or 5 is shown as delivered, and codes of 4 or more make the redo kind
		/// visible. OrderPrint uses the same 1 and 5 test.
		/// </summary>
		private  int orderFinished;
				
		/// <summary>
		/// OrderPrint draws the sent icon only for send state 2.
		/// </summary>
		private  int orderSendState;
		private  double orderSub;
		private  double orderPriced;
		private  String orderSalesman="";
		private  DateTime orderDeliverDay;
		private  String orderBoxNO="";
		private  DateTime orderFinishDate;
		private  DateTime orderSendDate;
		private  String orderRemark="";
		private  String orderType="";
		private  String orderTryInType="";
		private  String orderTryInState="";
		private  String orderIsFree="";
		private  String orderRedoKind="";
		private  String orderPaidDay="";
		/// <summary>
		/// The getter returns this same ArrayList, so items added through it change this order. Its
		/// items are untyped.
		/// </summary>
		private	 System.Collections.ArrayList orderProductArr = new System.Collections.ArrayList();
		private	 int[] productsCount = new int[0];
		
		private String orderDept=""; 
		
		/**
		 * @return Returns the orderDept.
		 */
		public String getOrderDept()
		{
			return orderDept;
		}
		/**
		 * @param orderDept The orderDept to set.
		 */
		public  void setOrderDept(String orderDept)
		{
			this.orderDept = orderDept;
		}
		/**
		 * @return Returns the orderArea.
		 */
		public  String getOrderArea() {
			return orderArea;
		}
		/**
		 * @param orderArea The orderArea to set.
		 */
		public  void setOrderArea(String orderArea) {
			this.orderArea = orderArea;
		}
		/**
		 * @return Returns the orderAcceptTime.
		 */
		public  DateTime getOrderAcceptTime() {
			return orderAcceptTime;
		}
		/**
		 * @param orderAcceptTime The orderAcceptTime to set.
		 */
		public  void setOrderAcceptTime(DateTime orderAcceptTime) {
			this.orderAcceptTime = orderAcceptTime;
		}
		/**
		 * @return Returns the orderBoxNO.
		 */
		public  String getOrderBoxNO() {
			return orderBoxNO;
		}
		/**
		 * @param orderBoxNO The orderBoxNO to set.
		 */
		public  void setOrderBoxNO(String orderBoxNO) {
			this.orderBoxNO = orderBoxNO;
		}
		/**
		 * @return Returns the orderCustomerNo.
		 */
		public String getOrderCustomerNo() {
			return orderCustomerNo;
		}
		/**
		 * @param orderCustomerNo The orderCustomerNo to set.
		 */
		public void setOrderCustomerNo(String orderCustomerNo) {
			this.orderCustomerNo = orderCustomerNo;
		}
		/**
		 * @return Returns the orderDeliverDay.
		 */
		public DateTime getOrderDeliverDay() {
			return orderDeliverDay;
		}
		/**
		 * @param orderDeliverDay The orderDeliverDay to set.
		 */
		public void setOrderDeliverDay(DateTime orderDeliverDay) {
			this.orderDeliverDay = orderDeliverDay;
		}
		/**
		 * @return Returns the orderDoctor.
		 */
		public String getOrderDoctor() {
			return orderDoctor;
		}
		/**
		 * @param orderDoctor The orderDoctor to set.
		 */
		public void setOrderDoctor(String orderDoctor) {
			this.orderDoctor = orderDoctor;
		}
		/**
		 * @return Returns the orderFinished.
		 */
        public String getOrderFinished()
        {
            // Returns "已交货" only for codes 1 and 5 and "未完成" for every other value. Keep this in
            // step with drawOrderState.
            String finishState = "";

            if (orderFinished == 1 || orderFinished == 5)
            {
                finishState = "已交货";
            }
            else
            {

                finishState = "未完成";
            }

            return finishState;
        }
		/// <summary>
		/// The argument is ignored. It only selects this overload, which returns the raw finish
		/// code.
		/// </summary>
		public int getOrderFinished(int anyIntegerNumber) {
			return orderFinished;
		}
		/**
		 * @param orderFinished The orderFinished to set.
		 */
		public void setOrderFinished(int orderFinished) {
			this.orderFinished = orderFinished;
		}
		/**
		 * @return Returns the orderHospital.
		 */
		public String getOrderHospital() {
			return orderHospital;
		}
		/**
		 * @param orderHospital The orderHospital to set.
		 */
		public void setOrderHospital(String orderHospital) {
		   this.orderHospital = orderHospital;
		}
		/**
		 * @return Returns the orderId.
		 */
		public String getOrderId() {
			return orderId;
		}
		/**
		 * @param orderId The orderId to set.
		 */
		public void setOrderId(String orderId) {
			this.orderId = orderId;
		}
		/**
		 * @return Returns the orderIsFree.
		 */
		public String getOrderIsFree()
        {
            String orderIsFreeStr;
			// == on strings compares their contents. Only "0" and "1" map to text, and anything
			// else, including null, gives "".
			if (this.orderIsFree == "0") {
				orderIsFreeStr = "否";
			} else if (this.orderIsFree == "1") {
				orderIsFreeStr = "是";
			} else {
				orderIsFreeStr = "";
			}
			return orderIsFreeStr;
		}
		/**
		 * @param orderIsFree The orderIsFree to set.
		 */
		public void setOrderIsFree(String orderIsFree) {
			this.orderIsFree = orderIsFree;
		}
		/**
		 * @return Returns the orderNo.
		 */
		public String getOrderNo() {
			return orderNo;
		}
		/**
		 * @param orderNo The orderNo to set.
		 */
		public void setOrderNo(String orderNo) {
			this.orderNo = orderNo;
		}
		/**
		 * @return Returns the orderPaidDay.
		 */
        public String getOrderPaidDay()
        {
            String orderPaidState;
            // Only an exact "" counts as unpaid. A null paid day is not equal to "" and reads as
            // paid.
            if (orderPaidDay == "") {
                orderPaidState = "未付款";
            } else {
                orderPaidState = "已付款";
            }
				
			
			return orderPaidState;
		}

		/**
		 * @param orderPaidDay The orderPaidDay to set.
		 */
		public void setOrderPaidDay(String orderPaidDay) {
			this.orderPaidDay = orderPaidDay;
		}
		/**
		 * @return Returns the orderPatient.
		 */
		public String getOrderPatient() {
			return orderPatient;
		}
		/**
		 * @param orderPatient The orderPatient to set.
		 */
		public void setOrderPatient(String orderPatient) {
			this.orderPatient = orderPatient;
		}
		/**
		 * @return Returns the orderPriced.
		 */
		public double getOrderPriced() {
			return orderPriced;
		}
		/**
		 * @param orderPriced The orderPriced to set.
		 */
		public void setOrderPriced(double orderPriced) {
			this.orderPriced = orderPriced;
		}
		/**
		 * @return Returns the orderRedoKind.
		 */
		public String getOrderRedoKind() {
			String redoKind = "";
			// Below finish code 4, this returns "" whatever redo code is stored.
			if (orderFinished >= 4) { // 返修或重做，重做/返修信息在月完成后才有
				if (this.orderRedoKind == "0") {
					redoKind = "返修";
				} else if (this.orderRedoKind == "1") {
					redoKind = "重做";
				} else {
					redoKind = "";
				}
			} else {
				redoKind = "";
			}
			return redoKind;
		}
		/**
		 * @param orderRedoKind The orderRedoKind to set.
		 */
		public void setOrderRedoKind(String orderRedoKind) {
			this.orderRedoKind = orderRedoKind;
		}
		/**
		 * @return Returns the orderRemark.
		 */
		public String getOrderRemark() {
			return orderRemark;
		}
		/**
		 * @param orderRemark The orderRemark to set.
		 */
		public void setOrderRemark(String orderRemark) {
			this.orderRemark = orderRemark;
		}
		/**
		 * @return Returns the orderSalesman.
		 */
		public String getOrderSalesman() {
			return orderSalesman;
		}
		/**
		 * @param orderSalesman The orderSalesman to set.
		 */
		public void setOrderSalesman(String orderSalesman) {
			this.orderSalesman = orderSalesman;
		}
	
		/**
		 * @return Returns the orderSub.
		 */
		public  double getOrderSub() {
			return orderSub;
		}
		/**
		 * @param orderSub The orderSub to set.
		 */
		public void setOrderSub(double orderSub) {
			this.orderSub = orderSub;
		}
		
		/**
		 * @return Returns the orderTryInState.
		 */
		public String getOrderTryInState()
        {
            string strText;
            // Codes "0" to "3" map to try-in text, and any other value, including null, gives "".
            switch (this.orderTryInState)
            {
                case "0":

                    strText = "无试戴";
                    break;

                case "1":
                    strText = "试戴前";
                    break;
                case "2":
                    strText = "试戴中";
                    break;
                case "3":
                    strText = "试戴返回";
                    break;
                default:
                    strText = "";
                    break;
            }
			return strText;
		}
		/**
		 * @param orderTryInState The orderTryInState to set.
		 */
		public void setOrderTryInState(String orderTryInState) {
			this.orderTryInState = orderTryInState;
		}
		/**
		 * @return Returns the orderTryInType.
		 */
		public String getOrderTryInType() {
			return orderTryInType;
		}
		/**
		 * @param orderTryInType The orderTryInType to set.
		 */
		public void setOrderTryInType(String orderTryInType) {
			this.orderTryInType = orderTryInType;
		}
		/**
		 * @return Returns the orderType.
		 */
		public String getOrderType() {
			return orderType;
		}
		/**
		 * @param orderType The orderType to set.
		 */
		public void setOrderType(String orderType) {
			this.orderType = orderType;
		}
		
	

		/**
		 * @return Get Method for the orderFinishDate.
		 */
		public DateTime getOrderFinishDate() {
			return orderFinishDate;
		}
		/**
		 * @param orderFinishDate The orderFinishDate to set.
		 */
		public void setOrderFinishDate(DateTime orderFinishDate) {
			this.orderFinishDate = orderFinishDate;
		}
		/**
		 * @return Get Method for the orderSendDate.
		 */
		public DateTime getOrderSendDate() {
			return orderSendDate;
		}
		/**
		 * @param orderSendDate The orderSendDate to set.
		 */
		public void setOrderSendDate(DateTime orderSendDate) {
			this.orderSendDate = orderSendDate;
		}
		/**
		 * @return Returns the orderSendState.
		 */
		public int getOrderSendState() {
			return orderSendState;
		}
		/**
		 * @param orderSendState The orderSendState to set.
		 */
		public void setOrderSendState(int orderSendState) {
			this.orderSendState = orderSendState;
		}
		/**
		 * @return Returns the orderProductArr.
		 */
		public System.Collections.ArrayList getOrderProductArr() 
		{
			return orderProductArr;
		}
		/**
		 * @param orderProductArr The orderProductArr to set.
		 */
		public void setOrderProductArr(System.Collections.ArrayList orderProductArr) 
		{
			this.orderProductArr = orderProductArr;
		}
		public int[] getProductsCount() {
			return productsCount;
		}
		public  void setProductsCount(int[] productsCount) {
			this.productsCount = productsCount;
		}
	}
}
