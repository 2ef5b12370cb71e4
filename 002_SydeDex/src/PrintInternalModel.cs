/*
 * Carries one record of eight string values, each in its own per-instance field behind a public
 * property with no checks. A new instance starts with every field null. Unlike PrintOrderModel and
 * GetMBModel, whose fields are static, each instance here keeps its own values. Several of these
 * records can therefore exist side by side without overwriting one another.
 */
namespace SydeDex
{
    public class PrintInternalModel
    {
        private string internalredokind;
        public string InternalRedoKind
        {
            set
            {
                internalredokind = value;
            }
            get
            {
                return internalredokind;
            }
        }
        private string internalReasonPerson;
        public string InternalReasonPerson
        {
            set
            {
                internalReasonPerson = value;
            }
            get
            {
                return internalReasonPerson;
            }
        }
        private string internalDepartmentName;
        public string InternalDepartmentName
        {
            set
            {
                internalDepartmentName = value;
            }
            get
            {
                return internalDepartmentName;
            }
        }
        private string internalReason;
        public string InternalReason
        {
            set
            {
                internalReason = value;
            }
            get
            {
                return internalReason;
            }
        }
        private string internalProcessName;
        public string InternalProcessName
        {
            set
            {
                internalProcessName = value;
            }
            get
            {
                return internalProcessName;
            }
        }
        private string internalEmployeeName;
        public string InternalEmployeeName
        {
            set
            {
                internalEmployeeName = value;
            }
            get
            {
                return internalEmployeeName;
            }
        }
        /// <summary>
        /// InternalTeethPosition is free text, and nothing here checks its content.
        /// </summary>
        private string internalTeethPosition;
        public string InternalTeethPosition
        {
            set
            {
                internalTeethPosition = value;
            }
            get
            {
                return internalTeethPosition;
            }
        }
        /// <summary>
        /// InternalDateTime is a string, not a DateTime, so its format is whatever the caller
        /// stored. No parsing or validation happens here.
        /// </summary>
        private string internalDateTime;
        public string InternalDateTime
        {
            set
            {
                internalDateTime = value;
            }
            get
            {
                return internalDateTime;
            }
        }
    }
}
