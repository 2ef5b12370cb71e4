/*
 * Defines a fixed set of column descriptors for order listings, each pairing a header text with a
 * kind flag: 'O' on the order columns and 'P' on the product columns. The column array orders the
 * 23 order columns, and columnAll appends 8 product columns for 31. orderDetail and orderDetailAll
 * turn an OrderDetail (and, for the second, also a ProductDetail) into a row of strings whose
 * positions match those arrays, so columnInfo(i) or columnInfoAll(i) gives the header for element
 * i. Because the constructor that sets a name is private, the static fields are the only named
 * descriptors.
 */
using System;

namespace DentalLibrary.order
{
    public class OrderColumns
    {
        /// <summary>
        /// These header strings are static readonly rather than const and are declared first.
        /// Static initializers run in textual order, so each string is set before the descriptor
        /// instances below read it.
        /// </summary>
        public static readonly String ORDER_ID = "序号";
        public static readonly String ORDER_NO = "订单号";
        public static readonly String ORDER_AREA = "地区";
        public static readonly String ORDER_HOSPITAL = "医院";
        public static readonly String ORDER_DOCTOR = "医生";
        public static readonly String ORDER_PATIENT = "患者";
        public static readonly String ORDER_ACCEPT_DATE = "收模时间";
        public static readonly String ORDER_FINISH_STATE = "完成状态";
        public static readonly String ORDER_SUB = "价格";
        public static readonly String ORDER_SALESMAN = "业务员";
        public static readonly String ORDER_DELIVER_DATE = "预交货时间";
        public static readonly String ORDER_BOX_NO = "盒号";
        public static readonly String ORDER_PAID_STATE = "付款状态";
        public static readonly String ORDER_DEPARTMENT = "当前部门";
        public static readonly String ORDER_FINISH_DATE = "完成时间";
        public static readonly String ORDER_SEND_DATE = "发货时间";
        public static readonly String ORDER_REMARK = "备注";
        public static readonly String ORDER_TYPE = "订单类型";
        public static readonly String ORDER_TRY_IN_TYPE = "试戴类型";
        public static readonly String ORDER_TRY_IN_STATE = "试戴";
        public static readonly String ORDER_IS_FREE = "免费";
        public static readonly String ORDER_REDOKIND = "返工";
        public static readonly String ORDER_CUSTOMER_NO = "客户号";
        public static readonly String PRODUCT_NAME = "产品名称";
        public static readonly String PRODUCT_COLOUR = "颜色";
        public static readonly String PRODUCT_PRICE = "单价";
        public static readonly String PRODUCT_MATERIAL_NAME = "贵金属";
        public static readonly String PRODUCT_MATERIAL_PRICE = "金属价格";
        public static readonly String PRODUCT_TEETH_NUMBER = "牙位";
        public static readonly String PRODUCT_TEETH_COUNT = "数量";
        public static readonly String PRODUCT_TEETH_AMOUNT = "小计";


        /// <summary>
        /// Header text, returned by ToString.
        /// </summary>
        private String name;
        /// <summary>
        /// Kind flag returned by getDetailType; the static instances use only 'O' and 'P'.
        /// </summary>
        private char type;

        /// <summary>
        /// Each descriptor is created once during static initialization and shared. Its name and
        /// type never change afterwards, since only the constructor assigns them.
        /// </summary>
        public static readonly OrderColumns orderID
                = new OrderColumns(ORDER_ID, 'O');

        public static readonly OrderColumns orderNo
                = new OrderColumns(ORDER_NO, 'O');

        public static readonly OrderColumns orderArea
                = new OrderColumns(ORDER_AREA, 'O');

        public static readonly OrderColumns orderHospital
                = new OrderColumns(ORDER_HOSPITAL, 'O');

        public static readonly OrderColumns orderDoctor
                = new OrderColumns(ORDER_DOCTOR, 'O');

        public static readonly OrderColumns orderPatient
                = new OrderColumns(ORDER_PATIENT, 'O');

        public static readonly OrderColumns orderAcceptdate
                = new OrderColumns(ORDER_ACCEPT_DATE, 'O');

        public static readonly OrderColumns orderFinishState
                = new OrderColumns(ORDER_FINISH_STATE, 'O');

        public static readonly OrderColumns orderSub
                = new OrderColumns(ORDER_SUB, 'O');

        public static readonly OrderColumns orderSalesman
                = new OrderColumns(ORDER_SALESMAN, 'O');

        public static readonly OrderColumns orderDeliverdate
                = new OrderColumns(ORDER_DELIVER_DATE, 'O');

        public static readonly OrderColumns orderBoxNo
                = new OrderColumns(ORDER_BOX_NO, 'O');

        public static readonly OrderColumns orderPaidState
                = new OrderColumns(ORDER_PAID_STATE, 'O');

        public static readonly OrderColumns orderDepartment
                = new OrderColumns(ORDER_DEPARTMENT, 'O');

        public static readonly OrderColumns orderFinishDate
                = new OrderColumns(ORDER_FINISH_DATE, 'O');

        public static readonly OrderColumns orderSendDate
                = new OrderColumns(ORDER_SEND_DATE, 'O');

        public static readonly OrderColumns orderRemark
                = new OrderColumns(ORDER_REMARK, 'O');

        public static readonly OrderColumns orderType
                = new OrderColumns(ORDER_TYPE, 'O');
        
        public static readonly OrderColumns orderTryInType
                = new OrderColumns(ORDER_TRY_IN_TYPE, 'O');
        
        public static readonly OrderColumns orderTryInState
                = new OrderColumns(ORDER_TRY_IN_STATE, 'O');

        public static readonly OrderColumns orderIsFree
                = new OrderColumns(ORDER_IS_FREE, 'O');

        public static readonly OrderColumns orderRedoKind
                = new OrderColumns(ORDER_REDOKIND, 'O');

        public static readonly OrderColumns orderCustomerNo
                = new OrderColumns(ORDER_CUSTOMER_NO, 'O');

        /// <summary>
        /// From here on the descriptors carry 'P', which getDetailType reports so callers can tell
        /// product columns from order columns.
        /// </summary>
        public static readonly OrderColumns productName
                = new OrderColumns(PRODUCT_NAME, 'P');

        public static readonly OrderColumns productColour
                = new OrderColumns(PRODUCT_COLOUR, 'P');

        public static readonly OrderColumns productPrice
                = new OrderColumns(PRODUCT_PRICE, 'P');

        public static readonly OrderColumns productMaterialName
                = new OrderColumns(PRODUCT_MATERIAL_NAME, 'P');

        public static readonly OrderColumns productMaterialPrice
                = new OrderColumns(PRODUCT_MATERIAL_PRICE, 'P');
        
        public static readonly OrderColumns productTeethNumber
                = new OrderColumns(PRODUCT_TEETH_NUMBER, 'P');
        
        public static readonly OrderColumns postCount
                = new OrderColumns(PRODUCT_TEETH_COUNT, 'P');
        
        public static readonly OrderColumns productAmount
                = new OrderColumns(PRODUCT_TEETH_AMOUNT, 'P');

        /// <summary>
        /// The arrays are declared after all instances, so their initializers read non-null
        /// references; moved above them, they would hold nulls. Readonly fixes only the array
        /// reference, so callers can still replace elements.
        /// </summary>
        public static readonly OrderColumns[] column = { orderID, orderNo, orderArea, orderHospital, orderDoctor, orderPatient, orderAcceptdate, 
        orderFinishState, orderSub, orderSalesman, orderDeliverdate, orderBoxNo, orderPaidState, orderDepartment, orderFinishDate, 
        orderSendDate, orderRemark, orderType, orderTryInType, orderTryInState, orderIsFree, orderRedoKind, orderCustomerNo};

         /// <summary>
         /// columnAll follows this order, not the declaration order of the product fields:
         /// productTeethNumber is declared before postCount and productAmount but sits last, at
         /// index 30.
         /// </summary>
         public static readonly OrderColumns[] columnAll = {orderID, orderNo, orderArea, orderHospital, orderDoctor, orderPatient,orderAcceptdate,
        orderFinishState, orderSub, orderSalesman,orderDeliverdate, orderBoxNo, orderPaidState, orderDepartment, orderFinishDate,orderSendDate,
        orderRemark, orderType, orderTryInType, orderTryInState, orderIsFree, orderRedoKind, orderCustomerNo, productName,productColour,
        productPrice,productMaterialName, productMaterialPrice,postCount , productAmount, productTeethNumber};


        /// <summary>
        /// Private, so names and kinds are fixed to the static instances above.
        /// </summary>
        private OrderColumns(String name, char type)
        {
            this.name = name;
            this.type = type;
        }

        /// <summary>
        /// An instance made here has a null name and the '\0' type, so ToString returns null and
        /// getDetailType returns '\0'. It can still be used to call orderDetail and orderDetailAll,
        /// which use no instance state.
        /// </summary>
        public OrderColumns()//for add orderDetailAll return string[] add
        {
            
        }
        /// <summary>
        /// Returns the header text; for example, orderBoxNo.ToString() gives "盒号".
        /// </summary>
        public override String ToString()
        {
            return name;
        }

        /// <summary>
        /// Returns the kind flag set at construction, 'O' or 'P' for the static descriptors.
        /// </summary>
        public char getDetailType()
        {
            return type;
        }

        /// <summary>
        /// Builds 23 strings in column order; for example, r[11] is od.getOrderBoxNO() under
        /// column[11], orderBoxNo. Non-string values go through ToString(), so their text is
        /// whatever their types produce. Adding a column means changing this array and column
        /// together at the same position.
        /// </summary>
        public String[] orderDetail(OrderDetail od)
        {
            String[] r = { od.getOrderId(),
                         od.getOrderNo(),
                         od.getOrderArea(),
                         od.getOrderHospital(),
                         od.getOrderDoctor(),
                         od.getOrderPatient(),
                         od.getOrderAcceptTime().ToString(),
                         od.getOrderFinished().ToString(),
                         od.getOrderSub().ToString(),
                         od.getOrderSalesman(),
                         od.getOrderDeliverDay().ToString(),
                         od.getOrderBoxNO(),
                         od.getOrderPaidDay().ToString(),
                         od.getOrderDept(),
                         od.getOrderFinishDate().ToString(),
                         od.getOrderSendDate().ToString(),
                         od.getOrderRemark(),
                         od.getOrderType(), 
                         od.getOrderTryInType(), 
                         od.getOrderTryInState(),
                         od.getOrderIsFree(),
                         od.getOrderRedoKind(),
                         od.getOrderCustomerNo()//cn  
                         };
            return r;
        }

        /// <summary>
        /// num must be 0 to 22; anything else throws IndexOutOfRangeException from the array
        /// access.
        /// </summary>
        public static OrderColumns columnInfo(int num)
        {
            return column[num];
        }

        /// <summary>
        /// The first 23 entries repeat orderDetail, then 8 come from pd, for 31 in columnAll order.
        /// For example, r[23] is pd.getTName() under productName and r[30] is pd.getTNo() under
        /// productTeethNumber. Both arguments must be non-null, since entries call into each of
        /// them.
        /// </summary>
        public String[] orderDetailAll(OrderDetail od, ProductDetail pd)
        {
            String[] r = { od.getOrderId(),
                         od.getOrderNo(),
                         od.getOrderArea(),
                         od.getOrderHospital(),
                         od.getOrderDoctor(),
                         od.getOrderPatient(),
                         od.getOrderAcceptTime().ToString(),
                         od.getOrderFinished().ToString(),
                         od.getOrderSub().ToString(),
                         od.getOrderSalesman(),
                         od.getOrderDeliverDay().ToString(),
                         od.getOrderBoxNO(),
                         od.getOrderPaidDay().ToString(),
                         od.getOrderDept(),
                         od.getOrderFinishDate().ToString(),
                         od.getOrderSendDate().ToString(),
                         od.getOrderRemark(),
                        od.getOrderType(), 
                         od.getOrderTryInType(), 
                         od.getOrderTryInState(),
                         od.getOrderIsFree(),
                         od.getOrderRedoKind(),
                         od.getOrderCustomerNo(), //cn
                         pd.getTName(),
                         pd.getTColor(),
                         pd.getProductPrice().ToString(),
                         pd.getTMaterialName(),
                         pd.getTMCount().ToString(),
                         pd.getPostCount(),
                         pd.getTAmount().ToString(),
                         pd.getTNo()
                         };
            return r;
        }

        /// <summary>
        /// num must be 0 to 30, the length of columnAll minus one.
        /// </summary>
        public static OrderColumns columnInfoAll(int num)
        {
            return columnAll[num];
        }
    }
}
