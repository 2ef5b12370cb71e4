/*
 * Turns caught exceptions into messages for the user. Each public method prefixes a fixed or
 * supplied text to the exception's Message and shows the result in a Windows Forms message box.
 * None of these methods rethrows the exception.
 */
using System;
using System.Web;
using System.Windows.Forms;

namespace DentalLibrary.currentException
{
    public abstract class CurrentException
    {

        private static void webException(Exception ex, String msg) 
        {
            // Writes the text into the current HTTP response and then ends that response, so this
            // needs a live HttpContext.
            HttpContext.Current.Response.Write(msg + ex.Message);
            HttpContext.Current.Response.End();
        }
        private static void winException(Exception ex, String msg) 
        {
            MessageBox.Show(msg + ex.Message);
        }

        public static void throwCurrentException(Exception ex) 
        {
            CurrentException.winException(ex, "错误！");
        }

        public static void throwsCanNotCreateConnectionException(Exception ex) 
        {
            CurrentException.winException(ex, "连接数据库失败！"); 
        }

        public static void throwsSelectException(Exception ex)
        {
            CurrentException.winException(ex, "查询错误！");
        }

        public static void throwsUpdateException(Exception ex) 
        {
            CurrentException.winException(ex, "更新失败！"); 
        }

        public static void throwsFileNotFoundException(String msg, Exception ex) 
        {
            CurrentException.winException(ex, msg); 
        }
    }
}
