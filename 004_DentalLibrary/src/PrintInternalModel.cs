/*
 * Carries the text shown on an internal-process rework QR-code template, from the rework kind and
 * reason through the responsible person and department to the process, operator, tooth position
 * and date. Unlike the static fields in GetMBModel, each field here belongs to its own instance.
 * Each property stores whatever it is given, null included, with no checks.
 */
using System;

namespace DentalLibrary
{
    //内部工序二维码模板实体，PrintInternalUSC中使用
    public class PrintInternalModel
    {
        private String internalredokind; //返工种类
        public String InternalRedoKind
        {
            get { return internalredokind; }
            set { internalredokind = value; }
        }
        private String internalReasonPerson; //责任人
        public String InternalReasonPerson
        {
            get { return internalReasonPerson; }
            set { internalReasonPerson = value; }
        }
        private String internalDepartmentName; //责任部门
        public String InternalDepartmentName
        {
            get { return internalDepartmentName; }
            set { internalDepartmentName = value; }
        }
        private String internalReason; //返工原因
        public String InternalReason
        {
            get { return internalReason; }
            set { internalReason = value; }
        }
        private String internalProcessName; //工序名称
        public String InternalProcessName
        {
            get { return internalProcessName; }
            set { internalProcessName = value; }
        }
        private String internalEmployeeName; //操作人
        public String InternalEmployeeName
        {
            get { return internalEmployeeName; }
            set { internalEmployeeName = value; }
        }
        private String internalTeethPosition; //牙位
        public String InternalTeethPosition
        {
            get { return internalTeethPosition; }
            set { internalTeethPosition = value; }
        }
        /// <summary>
        /// The date is kept as a string, so its format is whatever the caller writes; nothing here
        /// parses or validates it.
        /// </summary>
        private String internalDateTime; //日期
        public String InternalDateTime
        {
            get { return internalDateTime; }
            set { internalDateTime = value; }
        }
    }

}
