/*
 * Holds eight string fields, each read and written through a matching property. The properties
 * pass values through unchanged, with no checks and no conversions. No property reads or changes
 * another property's field.
 */
namespace DentalLibrary
{
    public class PrintRedoModel
    {
        public PrintRedoModel()
        {
        }

         /// <summary>
         /// None of these fields has an initializer, so each property returns null until its setter
         /// has been called.
         /// </summary>
         string nextDept;
         string redoKind;
         string ename;
         string dept;
          string redoRemark;
          string redoReason;
          string oldOrderid;
          string lastpreson;

         /// <summary>
         /// The getter and setter touch only nextDept, and the same pattern holds for every
         /// property below.
         /// </summary>
         public string NextDept
        {
            get { return nextDept; }
            set { nextDept = value; }
        }
    
         public string RedoKind
        {
            get { return redoKind; }
            set { redoKind = value; }
        }
          public string Ename
        {
            get { return ename; }
            set { ename = value; }
        }
          public string Dept
        {
            get { return dept; }
            set { dept = value; }
        }
          public string RedoRemark
        {
            get { return redoRemark; }
            set { redoRemark = value; }
        }
          public string RedoReason
        {
            get { return redoReason; }
            set { redoReason = value; }
        }
          public string OldOrderid
        {
            get { return oldOrderid; }
            set { oldOrderid = value; }
        }
          public string Lastpreson
        {
            get { return lastpreson; }
            set { lastpreson = value; }
        }

    }
}
