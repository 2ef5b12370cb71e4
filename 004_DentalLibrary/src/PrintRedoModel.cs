namespace DentalLibrary
{
    /// <summary>
    /// Rework data for printing.
    /// </summary>
    public class PrintRedoModel
    {
        public PrintRedoModel()
        {
        }

         /// <summary>
         /// These six fields are static, so every instance shares them and a value set through one
         /// instance is seen through all of them. OldOrderid and Lastpreson stay per instance.
         /// </summary>
         static string nextDept;
         static string redoKind;
         static string ename;
         static string dept;
          static string redoRemark;
          static string redoReason;
          string oldOrderid;
          string lastpreson;

         public string NextDept
        {
            get { return PrintRedoModel.nextDept; }
            set { PrintRedoModel.nextDept = value; }
        }
    
         public string RedoKind
        {
            get { return PrintRedoModel.redoKind; }
            set { PrintRedoModel.redoKind = value; }
        }
          public string Ename
        {
            get { return PrintRedoModel.ename; }
            set { PrintRedoModel.ename = value; }
        }
          public string Dept
        {
            get { return PrintRedoModel.dept; }
            set { PrintRedoModel.dept = value; }
        }
          public string RedoRemark
        {
            get { return PrintRedoModel.redoRemark; }
            set { PrintRedoModel.redoRemark = value; }
        }
          public string RedoReason
        {
            get { return PrintRedoModel.redoReason; }
            set { PrintRedoModel.redoReason = value; }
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
