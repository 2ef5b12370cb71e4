/*
 * Moves print templates between the database and text files, loads the tb_xm table from a text
 * file, and handles multi-selection, alignment and copying of controls on the design panel. DCmb
 * writes the paper name, a "////" separator, the template line, another separator, and then one
 * line per tb_xmys row. DRMB reads that same layout back through insertZZ, insertmb and plain
 * inserts. Selected controls collect in More through lab_Y_MouseClick while Open is true, and the
 * alignment menu items pass them to LMR, which applies the change, resets their colours and
 * empties the selection. The remaining methods check the database schema for a primary key, an
 * identity column and stored procedures.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Collections.Generic;
using System.IO;
using System.Drawing;
using ThoughtWorks.QRCode.Codec;
using BarcodeLib;
using DentalLibrary;
namespace SydeDex
{
    public partial class FrmPrint : Form
    {
        //判断并更新数据库文字注释
        public void UPdateTBxm( int count)
        {
            // Reads exactly count lines from tb_xm.txt in the working directory, each holding five
            // '|' fields in the order xmid|xmname|xmdata|lxid|xmnum. The count must not exceed the
            // number of lines in the file: a missing line reads as null and Split then throws,
            // after tb_xm has already been emptied.
            if (File.Exists("tb_xm.txt"))//[如果存在]文件 "文件名[地址]"
            {
                
                // All rows are deleted before reading, so the file replaces the table rather than
                // merging into it.
                string sqlstr = "delete from tb_xm";
                CLsql.getsqlcom(sqlstr);//打开数据库 执行删除操作

                StreamReader sw = new StreamReader("tb_xm.txt");//实列化一个从文本中读取到的内容变量 StreamReader 一般为系统文件
                for (int i = 0; i < count; i++)//开始执行操作
                {
                    string xm = sw.ReadLine();

                    string[] xml = xm.Split('|');
                    sqlstr = "insert into tb_xm (xmid,xmname,xmdata,lxid,xmnum) values ";
                    // For example, the line "5|a|b|2|3" becomes the values ('5','a','b','2','3');
                    // a non-numeric first, fourth or fifth field makes Convert.ToInt32 throw.
                    sqlstr += " ('" + Convert.ToInt32(xml[0]) + "','" + SqlText(xml[1]) + "','" + SqlText(xml[2]) + "','" + Convert.ToInt32(xml[3]) + "','" + Convert.ToInt32(xml[4]) + "')";
                    CLsql.getsqlcom(sqlstr);
                }
                sw.Close();
                // The file is removed after loading, so a later call finds nothing and does
                // nothing.
                FileInfo di = new FileInfo("tb_xm.txt");
                di.Delete();
            }

        }

        private void btnRight_MouseMove(object sender, MouseEventArgs e)//按住鼠标控制点大小改变控件大小
        {
            btn = (Button)sender;

        }



        private void btnRight_MouseDown(object sender, MouseEventArgs e)
        {
            // Stores the pressed button in btn before the move handler is attached.
            btn = (Button)sender;
            // Attached on press and detached on release, as for btnLeft.
            btnRight.MouseMove += new MouseEventHandler(pl_sz_MouseMove);

        }



        private void btnRight_MouseUp(object sender, MouseEventArgs e)
        {
            // A new delegate removes the earlier one because delegates compare equal when their
            // target and method match.
            btnRight.MouseMove -= new MouseEventHandler(pl_sz_MouseMove);
        }

        /// <summary>
        /// Applies mode l to every control in More, using x as the target: 0 sets Left to x, 1
        /// centres the control in panel and ignores x, 2 puts the right edge at x, 3 sets Top to x,
        /// 4 sets the height and 5 sets the width. Any other l changes nothing, but the selection
        /// is still reset.
        /// </summary>
        private void LMR(int x, int l)
        {
            foreach (Control C in More)//控件集合循环
            {
                if (l == 0)//0为左对齐操作
                    C.Left = x;
                if (l == 1)//1为中对齐操作
                    C.Left = (panel.Width - C.Width) / 2;
                if (l == 2)
                {
                    // Controls wider than x are skipped, because Left would otherwise be negative;
                    // with x = 300 and width 80, Left becomes 220.
                    if (x >= C.Width)      //2为右对齐操作
                        C.Left = x - C.Width;
                }


                if (l == 3)//3为水平对齐操作
                    C.Top = x;
                if (l == 4)//4为同高度操作
                    C.Size = new Size(C.Size.Width, x);
                if (l == 5)//5为同宽度操作
                    C.Size = new Size(x, C.Size.Height);
                xytag(C);
            }

            // Restore walks More, so it has to run before More.Clear, or no colours would be
            // reset.
            Restore();      //After the end of the expropriation of the control, the option box is missed and the restore control is also red.
            More.Clear();//控件集合清0
            toolTip1.SetToolTip(panel, "");//在右键菜单操作之后 将控件框后面的提示文字取消
        }


        private void lab_Y_KeyDown(object sender, KeyEventArgs e)
        {
            Keys K = e.KeyCode;
        }

      

        private void pl_sz_MouseDown(object sender, MouseEventArgs e)
        {

        }

        /// <summary>
        /// Clicking toggles a label in the selection while Open is true. addList removes a label
        /// that is already selected; otherwise the label is added and highlighted. The tooltip then
        /// shows how many controls are selected.
        /// </summary>
        private void lab_Y_MouseClick(object sender, MouseEventArgs e)
        {
            if (Open)
            {
                Label HL = (Label)sender;
                int ret = addList(HL);
                if (ret != 1)
                {
                    More.Add(HL);
                    HL.BackColor = Color.LightBlue;


                }
                if (More != null)
                {
                    toolTip1.SetToolTip(panel, "已选中" + More.Count);
                }

            }

        }


       


        /// <summary>
        /// Returns 1 after removing HC when it is already in More, and 0 otherwise. Returning
        /// straight after the removal means the loop never steps on over the changed collection.
        /// </summary>
        private int addList(Control HC)
        {
            foreach (Control C in More)
                if (C == HC)
                {
                    More.Remove(C);
                    return 1;
                }

            return 0;
        }

        private void txt_WT_KeyUp(object sender, KeyEventArgs e)
        {
            // Releasing Shift ends selection mode, so later clicks no longer add to More.
            if (e.KeyCode == Keys.ShiftKey) Open = false;
        }


        private void 左对齐ZToolStripMenuItem_Click(object sender, EventArgs e)
        {

        }

        private void 居中XToolStripMenuItem_Click(object sender, EventArgs e)
        {

        }

        private void 右对齐CToolStripMenuItem_Click(object sender, EventArgs e)
        {

        }

        private void 水平对齐QToolStripMenuItem_Click(object sender, EventArgs e)
        {

        }
        /// <summary>
        /// Sets each selected control's BackColor back according to its AccessibleName: one name
        /// gives yellow, one gives black and four give transparent. Controls with any other name
        /// keep their selection colour.
        /// </summary>
        private void Restore()//批量对齐 会选中许多控件，所以选择活动结束后所有控件需要还原
        {
            foreach (Control ctrl in More)
            {
                
                switch (ctrl.AccessibleName)
                {
                    case "自定义":
                        ctrl.BackColor = Color.Yellow;
                        break;
                    case "线条":
                        ctrl.BackColor = Color.Black;
                        break;
                    case "二维码":
                        ctrl.BackColor = Color.Transparent;
                        break;
                    case "元素":
                        ctrl.BackColor = Color.Transparent;
                        break;
                    case "矩形":
                        ctrl.BackColor = Color.Transparent;
                        break;
                    case "条形码":
                        ctrl.BackColor = Color.Transparent;
                        break;
                }
            }
        }

        private void linklab_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {

        }

        private void LinklbMB_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {

        }
        /// <summary>
        /// Closes the reader and then the connection through CLsql.con_close. Every reader from
        /// CLsql.gettable in this file ends here, on each branch, before the next query.
        /// </summary>
        private void clos(SqlDataReader sdr)//释放资源
        {
            sdr.Close();
            sdr.Dispose();
            CLsql.con_close();
        }

        /// <summary>
        /// Doubles each single quote so the value fits inside a quoted SQL literal: a'b becomes
        /// a''b. A null stays null, and string concatenation then treats it as empty.
        /// </summary>
        private static string SqlText(string value)//SQL字符串中的单引号转义
        {
            return value == null ? null : value.Replace("'", "''");
        }

        /// <summary>
        /// Writes the template named in txb_mbName to filename in the layout DRMB reads.
        /// </summary>
        public void DCmb(string filename)
        {
            if (File.Exists(filename))
            {
                // The file is deleted and recreated empty, so the writer opened in append mode
                // right after starts from nothing.
                FileInfo file = new FileInfo(filename);
                file.Delete();
            }
            FileStream aFile = new FileStream(filename, FileMode.Create);//创建一个filename文件 类型为"路径"类型为文件 权限为创建 
            aFile.Close();//关闭
            StreamWriter sw = new StreamWriter(filename, true); //实例化filename文件类型 ture为不覆盖

            string business = txb_zz.Text.Trim();
            sw.WriteLine(business);//写入文本 (纸张名称)txb_zz (标示[行]符) "////"

            sw.WriteLine("////");
            string mbname = txb_mbName.Text.Trim();//(模版名称)txb_mbName.Text

            // isnull makes mblx and howmanytoothkind come back as 0 rather than null, so those
            // last two fields are never empty.
            SqlDataReader sdr = CLsql.gettable("select mbname,printcross,rowpicth,timelx,pricelx,isnull(mblx,0) mblx ,isnull(howmanytoothkind,0) howmanytoothkind from tb_mb where mbname='" + SqlText(mbname) + "'");//数据库选中是否有模版名称
            // When no template has the typed name, the line holds only that name instead of the
            // seven '|' fields.
            if (sdr.HasRows)
            {
                sdr.Read();
                mbname = Convert.ToString(sdr["mbname"]) + "|" + Convert.ToString(sdr["printcross"]) + "|" + Convert.ToString(sdr["rowpicth"]) + "|" + Convert.ToString(sdr["timelx"]) + "|" + Convert.ToString(sdr["pricelx"]);
                mbname = mbname + "|" + Convert.ToString(sdr["mblx"]) + "|" + Convert.ToString(sdr["howmanytoothkind"]);
            }
            clos(sdr);
            sw.WriteLine(mbname);//写入文本 模版名称，交叉数，行距，时间类型，价格类型

            sw.WriteLine("////");

            // getMbid runs before the query below, which filters on the mbid field.
            getMbid();//获取模版id

            DataTable DTmb = DT("select xmid,ztid,size,underline,x,y,bold,xmsizeh,xmsizew,othername from tb_xmys where mbid='" + mbid + "'", "tb_xmys");//数据库查找 项目id,标标id,大小,下划线,XY坐标,加粗,项目宽.项目高,其它名称 选中模版id

            if (DTmb != null)
            {
                for (int i = 0; i < DTmb.Rows.Count; i++)//开始循环模版数据[获取 项目id,标标id,大小,下划线,XY坐标,加粗,项目宽.项目高,其它名称]
                {

                    string bold = "0";
                    string underline = "0";

                    // Bit columns come back as Boolean and Convert.ToString gives "True" or
                    // "False", so these lines map them to "1" and "0"; a null gives an empty
                    // string and stays "0".
                    if (Convert.ToString(DTmb.Rows[i]["underline"]) == "True")
                        underline = "1"; //是否"下划线"
                    if (Convert.ToString(DTmb.Rows[i]["bold"]) == "True")
                        bold = "1";//是否"加粗"
                    // The ten fields are written in the order DRMB reads them back as sz[0] to
                    // sz[9], for example 12|3|9|1|40|80|0|20|100|name.
                    string str1 = Convert.ToString(DTmb.Rows[i]["xmid"]);//项目id
                    str1 = str1 + "|" + Convert.ToString(DTmb.Rows[i]["ztid"]);//标标id
                    str1 = str1 + "|" + Convert.ToString(DTmb.Rows[i]["size"]);//大小
                    str1 = str1 + "|" + underline;//是否下划线
                    str1 = str1 + "|" + Convert.ToString(DTmb.Rows[i]["x"]);//x坐标
                    str1 = str1 + "|" + Convert.ToString(DTmb.Rows[i]["y"]);//y坐标
                    str1 = str1 + "|" + bold;//是否加粗
                    str1 = str1 + "|" + Convert.ToString(DTmb.Rows[i]["xmsizeh"]);//项目高
                    str1 = str1 + "|" + Convert.ToString(DTmb.Rows[i]["xmsizew"]);//项目宽
                    str1 = str1 + "|" + Convert.ToString(DTmb.Rows[i]["othername"]);//其他名称
                    sw.WriteLine(str1);//保存文本 [操作结尾]
                }
            }
            // Closing flushes the buffered lines to the file.
            sw.Close();
        }


        private void linkLDT_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {

        }

        private void saveFileDialog1_FileOk(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // With an empty template name nothing is written, but the dialog still closes.
            if (txb_mbName.Text != "")
                DCmb(saveFileDialog1.FileName);
        }

        /// <summary>
        /// Builds a new adapter on ClassSQL.getcon() for each call, and Fill opens and closes a
        /// closed connection by itself. It returns a new table or throws, never null.
        /// </summary>
        private DataTable DT(string sqlstr, string tb_name)
        {
            DataTable dt = new DataTable(tb_name);
            SqlDataAdapter adapter = new SqlDataAdapter(sqlstr, ClassSQL.getcon());
            dt.Clear();
            adapter.Fill(dt);
            return dt;
        }

        private void openFileDialog1_FileOk(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // The success message and the form closing follow whether or not a file name was
            // given.
            if (openFileDialog1.FileName != "")
                DRMB(openFileDialog1.FileName);
            MessageBox.Show("导入成功，请重新进入窗体");

            this.Close();
        }


        /// <summary>
        /// Uses two flags: the first line that is not "////" becomes the paper, the second becomes
        /// the template, and every later such line becomes a tb_xmys row. Separator lines are
        /// skipped wherever they appear.
        /// </summary>
        public void DRMB(string filename)
        {
            bool zbs = true;//判断纸标示
            bool wbs = true;//判断模板标示
            if (File.Exists(filename))
            {
                using (StreamReader sw = new StreamReader(filename))//实列化打开文件
                {
                    int zzid = 0;
                    // This local mbid hides the form's mbid field, so the import leaves that field
                    // as it was.
                    int mbid = 0;
                    while (!sw.EndOfStream)
                    {

                        string str1 = sw.ReadLine();
                        if (zbs && str1 != "////")
                        {
                            zzid = insertZZ(str1);//得到纸id
                            zbs = false;
                        }
                        else if (wbs && str1 != "////")
                        {
                            mbid = insertmb(str1, zzid);
                            wbs = false;
                        }
                        else if (str1 != "////")
                        {

                            string[] sz = str1.Split('|');
                            // Only size, underline and bold fall back to "0" when empty; an empty
                            // numeric field anywhere else makes its Convert call throw.
                            if (sz[2] == "")//如果大小列空则赋0
                                sz[2] = "0";
                            if (sz[3] == "")//如果下划线列空则赋0
                                sz[3] = "0";
                            if (sz[6] == "")//如果加粗列空则赋0
                                sz[6] = "0";

                            str1 = "insert into tb_xmys (xmid,ztid,size,underline,x,y,bold,xmsizeh,xmsizew,othername,mbid) values ";//重写SQL语句
                            // Underline and bold are stored as the text "1" or "0", and each row
                            // is linked to the template id returned by insertmb.
                            str1 = str1 + "('" + Convert.ToInt32(sz[0]) + "','" + SqlText(sz[1]) + "','" + Convert.ToSingle(sz[2]) + "','" + SqlText(sz[3].ToString()) + "'," + "'" + Convert.ToInt32(sz[4]) + "','" + Convert.ToInt32(sz[5]) + "','" + SqlText(sz[6].ToString()) + "','" + Convert.ToSingle(sz[7]) + "','" + Convert.ToSingle(sz[8]) + "','" + SqlText(sz[9]) + "','" + mbid + "')";
                            CLsql.getsqlcom(str1);
                        }



                    }

                    sw.Close();
                }
            }
        }

        /// <summary>
        /// 插入纸张信息 查找纸张标示 与插入模板区分开来
        /// </summary>
        private int insertZZ(string zzname)
        {
            // Returns the zzid of the paper whose zzname equals the whole line. A new paper's size
            // is parsed from the text after '>', split on '*': "A>297*210" stores zsizeh 297 and
            // zsizew 210. A name without '>' or '*' makes the indexing throw.
            string sqlstr = "select zzid from tb_paper where zzname='" + SqlText(zzname) + "'";
            int ret = 0;
            SqlDataReader sdr = CLsql.gettable(sqlstr);
            if (sdr.HasRows)
            {
                sdr.Read();
                ret = Convert.ToInt32(sdr[0]);
                clos(sdr);
            }
            else
            {
                clos(sdr);
                string[] zz = zzname.Split('>');
                string[] zzsz = zz[1].Split('*');
                sqlstr = "insert into tb_paper (zsizew,zsizeh,zzname) values ('" + Convert.ToInt32(zzsz[1]) + "','" + Convert.ToInt32(zzsz[0]) + "','" + SqlText(zzname) + "')";
                CLsql.getsqlcom(sqlstr);
                // The recursive call finds the row just inserted, so it returns on the second
                // lookup.
                return insertZZ(zzname);
            }
            return ret;
        }

        /// <summary>
        /// 插入模板信息
        /// </summary>
        private int insertmb(string mb, int zzid)
        {
            // The line needs the seven fields DCmb writes:
            // mbname|printcross|rowpicth|timelx|pricelx|mblx|howmanytoothkind. printcross is
            // "1"/"0", or "True"/"False" where the column is a bit, as the loader accepts.
            string[] belt = mb.Split('|');

            int mbid = 0;
            string sqlstr = "";
            // Returns -1 when no template has this name.
            mbid = ishavembid(belt[0]);

            if (mbid == -1)//-1则说明数据库中并无此模板
            {//准备创建模板
                sqlstr = "insert into tb_mb (mbname,zzid,printcross,rowpicth,timelx,pricelx,mblx,howmanytoothkind) values ";
                // printcross becomes 1 for "True" or "1" and 0 for anything else, and rowpicth
                // must parse as a float.
                sqlstr = sqlstr + "('" + SqlText(belt[0]) + "','" + zzid + "','" + (belt[1] == "True" || belt[1] == "1" ? 1 : 0) + "','" + Convert.ToSingle(belt[2]) + "','" + SqlText(belt[3]) + "','" + SqlText(belt[4]) + "'";
                sqlstr = sqlstr + ",'" + SqlText(belt[5]) + "','" + SqlText(belt[6]) + "')";
                CLsql.getsqlcom(sqlstr);
                // The new id is read back by name once the insert is done.
                return ishavembid(belt[0]);
            }
            else//存在相同模板名称重命名
            {
                belt[0] = "x_" + belt[0];
                // Prefixing the whole line prefixes its first field, so names grow as T, x_T,
                // x_x_T until one is unused.
                mb = "x_" + mb;
                return insertmb(mb, zzid);
            }

        }

        /// <summary>
        /// 判断是否存在该模板
        /// </summary>
        /// <returns>不存在返回-1</returns>
        private int ishavembid(string mbname)
        {
            // Returns the mbid of the first matching row, or -1; the reader and connection are
            // closed on both paths.
            string sqlstr = "select mbid from tb_mb where mbname='" + SqlText(mbname) + "'";
            SqlDataReader sdr = CLsql.gettable(sqlstr);
            if (sdr.HasRows)
            {
                sdr.Read();
                int id = Convert.ToInt32(sdr[0]);
                clos(sdr);
                return id;
            }
            clos(sdr);
            return -1;
        }

        private void LinklbMB_LinkClicked_1(object sender, LinkLabelLinkClickedEventArgs e)
        {

        }

        private void 左对齐QToolStripMenuItem_Click(object sender, EventArgs e)//以第一个选中控件左边对齐
        {
            int x = 0;
            if (More != null && More.Count != 0)
            {
                // More[0] is the first control clicked into the selection, and it is also moved by
                // LMR, so it stays where it is.
                x = More[0].Left;
                LMR(x, 0);
            }
        }

        private void 居中WToolStripMenuItem_Click(object sender, EventArgs e)//在面板中水平居中
        {
            if (More != null && More.Count != 0)
            {
                // Mode 1 ignores x, so 0 is passed.
                LMR(0, 1);
            }
        }

        private void 右对齐EToolStripMenuItem_Click(object sender, EventArgs e)//以第一个选中控件右边对齐
        {
            int x = 0;
            if (More != null && More.Count != 0)
            {
                // Right is Left plus Width: a control at Left 100 with width 50 gives 150, and
                // every selected control's right edge moves to 150.
                x = More[0].Right;
                LMR(x, 2);
            }
        }

        private void 水平对齐RToolStripMenuItem_Click(object sender, EventArgs e)//以第一个选中控件上边对齐
        {
            int x = 0;
            if (More != null && More.Count != 0)
            {
                x = More[0].Top;
                LMR(x, 3);
            }
        }





        private void 复制ToolStripMenuItem_Click(object sender, EventArgs e)//复制快捷菜单操作
        {

             string hh ;
          foreach (Control C in panel.Controls)//判断活动平面内的控件
             {
                 // Builds a "Top*Left" key such as "40*120" and compares it with linename; only
                 // the first Label that matches is copied.
                 hh = C.Top.ToString() + "*" + C.Left.ToString();
                 if (hh == linename && (C.GetType().Name == "Label"))
                 {
                     Label l = li((Label)C);
                     // The copy is placed at (0,10), and xytag is called on it before it is added
                     // to the panel.
                     l.Location = new Point(0,10);
                     xytag(l);
                     panel.Controls.Add(l);//新控件的复制
                     break;
                 }
             }

        }
        /// <summary>
        /// Copies the label's text, size, font, colours, tag, name and accessible strings, but not
        /// its location. It attaches the same click, mouse and size handlers and the CMS_DEL menu,
        /// so the copy can be selected like the original.
        /// </summary>
        public Label li(Label HL)
        {
            Label l = new Label();
            l.AccessibleDescription = HL.AccessibleDescription;
            l.AccessibleName = HL.AccessibleName;
            l.AccessibleDefaultActionDescription = HL.AccessibleDefaultActionDescription;
            l.Size = HL.Size;
            l.Text = HL.Text;
            l.Tag = HL.Tag;
            l.Name = HL.Name;
            l.BorderStyle = HL.BorderStyle;
            l.BackColor = HL.BackColor;
            l.Font = HL.Font;

            l.MouseClick += new MouseEventHandler(lab_Y_MouseClick);
            l.MouseDown += new MouseEventHandler(peL_MouseDown);
            l.MouseMove += new MouseEventHandler(peL_MouseMove);
            l.SizeChanged += new EventHandler(peL_SizeChanged);
            l.ContextMenuStrip = CMS_DEL;
            return l;
        }

    

        private void labDR_Click(object sender, EventArgs e)
        {
            try
            {
                // The import itself runs in openFileDialog1_FileOk; here only exceptions from
                // showing the dialog are caught.
                openFileDialog1.ShowDialog();
            }
            catch (Exception e1)
            {
                MessageBox.Show(e1.Message);
            }
        }

        private void labDC_Click(object sender, EventArgs e)
        {
            try
            {
                // The export runs in saveFileDialog1_FileOk when the user confirms a file.
                saveFileDialog1.ShowDialog();
            }
            catch (Exception e1)
            {
                MessageBox.Show(e1.Message);
            }
        }


        private void FrmPrint_Paint(object sender, PaintEventArgs e)
        {

        }
        private void 同高DToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (More.Count != 0)
            {
                // The first selected control's height is applied to all of them, so 30 makes every
                // selected control 30 high.
                int x = More[0].Size.Height;
                LMR(x, 4);
            }

        }

        private void 同宽FToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (More.Count != 0)

            {
                int x = More[0].Size.Width;
                LMR(x, 5);
            }
        }







        private void labHelp_Click(object sender, EventArgs e)
        {
            // Mono's shell start cannot open a document; on Linux xdg-open does.
            if (Environment.OSVersion.Platform == PlatformID.Unix)
                System.Diagnostics.Process.Start("xdg-open", "单据打印设置说明书.doc");
            else
                System.Diagnostics.Process.Start("单据打印设置说明书.doc");
        }

        private void ckbCard_Click(object sender, EventArgs e)
        {

        }


        private void cboVersion_MouseEnter(object sender, EventArgs e)
        {
            // Shows the side-length formula: for example, s = 4 and v = 3 give L = 5*4+3 = 23 mm.
            // AutoPopDelay is in milliseconds and applies to the whole toolTip1 component.
            toolTip1.SetToolTip(cboVersion, "假设二维码的边长为L,version 为 v, size 为 s,则三者关系为 L=5*s+v (单位为毫米)");
            toolTip1.AutoPopDelay = 5000;//停留5秒
        }

        /// <summary>
        /// Reads xmname for xmid 67 over a separate connection and compares it with the same value
        /// from CLsql.GetFirst. When they differ, it returns all tb_xm rows from the separate
        /// connection; otherwise the table is empty. Errors are shown with "|isupdate" appended,
        /// and an empty table is returned.
        /// </summary>
        private DataTable IsUpdate()
        {
            DataTable dt = new DataTable("tb_xm");
            try
            {
                string connstr = "Data Source=server03.example;Initial Catalog=PrintDb;User Id=<user>;Password=<password>";
                SqlConnection conn = new SqlConnection(connstr);
                string sqlstr = "select xmname from tb_xm where xmid='67'";
                SqlCommand comm = new SqlCommand(sqlstr);
                conn.Open();
                comm.Connection = conn;
                string temp = (string)comm.ExecuteScalar();
                /////比较"师傅位置"
                string tempNow = "";
                tempNow = CLsql.GetFirst("select xmname from tb_xm where xmid='67'");
                if (temp != tempNow)
                {
                    SqlDataAdapter adapter = new SqlDataAdapter("select * from tb_xm", conn);
                    adapter.Fill(dt);

                }
                conn.Close();
                conn.Dispose();

            }
            catch (Exception E1)
            {
                MessageBox.Show(E1.Message + "|isupdate");
            }
            return dt;
        }
        private void ckbCard_CheckedChanged(object sender, EventArgs e)
        {
        }

        private void cmbProductSet_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cmbProductSet.SelectedIndex == 2)
            {
                // NumProNum is enabled only while the third item (index 2) is selected.
                this.NumProNum.Enabled = true;
            }
            else
            {
                this.NumProNum.Enabled = false;
            }
        }

        private void ckbPrintCross_CheckedChanged(object sender, EventArgs e)
        {
        }

        private void ckbPrintCross_Click(object sender, EventArgs e)
        {
        }


        private void IsCreatePK()///判断有无主键 没有则同步一个主键
        {
            // Counts primary-key objects whose parent is tb_mb; "1" means a key exists and nothing
            // more is done.
            string st = "select count(*) from [sysobjects] where xtype = 'pk' and parent_obj in (select [id] from [sysobjects] where [name] = 'tb_mb')";
            if (CLsql.GetFirst(st) == "1")
                return;
            if (!this.IsSYNC("p_print_pk"))
            {
                // The Yes/No answer is not read, so the method returns in both cases without
                // running the procedure.
                MessageBox.Show("请同步数据库!" + "\r" + "点击“否”时 可能不能正常使用某些功能", "提示", MessageBoxButtons.YesNo, MessageBoxIcon.Information);
                return;
            }
            st = "dbo.p_print_pk";
            // The procedure's name is sent as the command text; a procedure name that starts a
            // T-SQL batch is executed.
            CLsql.getsqlcom(st);
        }

        private void IsIDENTITY()//判断有无标示列 没有则同步一个标示列
        {
            // colstat 1 in syscolumns marks an identity column on tb_mb.
            string st = "select colstat from syscolumns where id=object_id('tb_mb') and colstat=1";
            if (CLsql.GetFirst(st) == "1")
                return;
            if (!this.IsSYNC("p_print_autoAndPk"))
            {
                DialogResult dr = MessageBox.Show("请同步数据库!", "提示", MessageBoxButtons.OK, MessageBoxIcon.Information);
                // Without the procedure the application exits after the message.
                Application.Exit();
                return;
            }
            st = "dbo.p_print_autoAndPk";
            CLsql.getsqlcom(st);
        }

        private bool IsSYNC(string PropertyName)//判断有无该存储过程
        {
            // object_id resolves the name and OBJECTPROPERTY keeps only stored procedures, so the
            // count is "1" when one exists.
            string st = "select count(name) as co from sysobjects where id=object_id('" + PropertyName + "') and OBJECTPROPERTY(id, N'IsProcedure')=1";
            if (CLsql.GetFirst(st) == "1")
                return true;
            return false;
        }
        private bool IsmbNameRight()//判断模板名
        {
            string st = "select mbid from tb_mb where mbname ='" + SqlText(txb_mbName.Text.Trim()) + "'";
            // Returns false when a template with the trimmed name already exists, and true when
            // the name is free.
            if (CLsql.GetFirst(st).Trim() != "")
                return false;
            return true;
        }

        private void cmb_rowpitch_SelectedIndexChanged(object sender, EventArgs e)
        {

        }
        private void groupBox1_Enter(object sender, EventArgs e)
        {

        }
        private void cmb_timeLX_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Acts only while the box is enabled (a date or time item is selected), an item is
            // named and label_name_selected is nonzero.
            if (cmb_timeLX.Enabled && cmb_timeLX.SelectedItem != null && txb_XMname.Text != "" && label_name_selected != 0)
            {
                // Only the first panel control whose Text equals txb_XMname is changed.
                foreach (Control ctrl in FrmPrint.panel.Controls)//根据项目选择时间类型
                {
                    if (ctrl.Text == txb_XMname.Text)
                    {
                        // Stores "01" followed by the chosen item, so an item X is stored as
                        // "01X". li copies this property, so copies keep it.
                        ctrl.AccessibleDefaultActionDescription = "01" + cmb_timeLX.SelectedItem.ToString();
                        break;
                    }
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            // components holds the designer-created components and is only disposed when disposing
            // is true.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

    }
}
