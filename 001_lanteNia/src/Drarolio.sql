-- Drarolio.sql: the tables, views and functions that lanteNia, the template designer and
-- DentalLibrary read and write. Run by 新建上传表 (osql). The print-template tables and views are
-- made anew, so existing card-print settings are cleared; every other table is created only
-- where it is missing.

-- Upload tables
if object_id('braderixUser') is null
create table braderixUser (UserName nvarchar(50), UserPass nvarchar(50), UserCoder nvarchar(50))
GO
if object_id('braderixMeterial') is null
create table braderixMeterial (MeterialName nvarchar(100), MeterialID bigint)
GO
if object_id('braderixProSet') is null
create table braderixProSet (ID int identity(1,1) primary key, braderixMeterialID bigint, ProductID int)
GO
if object_id('braderixProduct') is null
create table braderixProduct (ID int identity(1,1) primary key, Name nvarchar(100), Kind nvarchar(100))
GO
if object_id('lanteNiaID') is null
create table lanteNiaID (MID nvarchar(50), UpdateTime datetime)
GO

-- Home tables
if object_id('mechanic') is null
create table mechanic (id int identity(1,1) primary key, FactureNo nvarchar(50), oldnum nvarchar(50),
  customnum nvarchar(50), area nvarchar(50), HName nvarchar(100), DName nvarchar(50), PName nvarchar(50),
  PSex nvarchar(10), PAge int, sendman nvarchar(50), boxno nvarchar(50), Remark nvarchar(500),
  Instruction nvarchar(500), prokind nvarchar(50), mquality nvarchar(50), ModelNum int,
  AcceptDate datetime, DeliverDate datetime, FinishDate datetime, sendtime datetime, countdate datetime,
  canceltime datetime, InputDate datetime default getdate(), finished int default 0, NeedSend int default 0,
  TryState int default 0, ReDoKind int, IsFree int default 0, ispersonal int default 0, isCancel int default 0,
  sub money default 0, priced money default 0, rprice money default 0, Material nvarchar(20))
GO
if object_id('mdetail') is null
create table mdetail (id int identity(1,1) primary key, MID int, ToothKind nvarchar(100), TPosition nvarchar(10),
  Material nvarchar(50), color nvarchar(50), price money default 0, RPrice money default 0)
GO
if object_id('Product') is null
create table Product (ID int identity(1,1) primary key, Name nvarchar(100), kind nvarchar(100),
  OtherName nvarchar(100), LastYear int)
GO
if object_id('hospital') is null
create table hospital (ID int identity(1,1) primary key, Name nvarchar(100), Address nvarchar(200),
  Remark nvarchar(500), Tel nvarchar(50), NameCode nvarchar(50), CusKind nvarchar(50))
GO
if object_id('Doctor') is null
create table Doctor (ID int identity(1,1) primary key, HID int, Name nvarchar(50), Remark nvarchar(500))
GO
if object_id('systemset') is null
create table systemset (id int identity(1,1) primary key, Kind nvarchar(50), Value1 nvarchar(200),
  Value2 nvarchar(200), value3 image)
GO
if object_id('MAnnex') is null
create table MAnnex (id int identity(1,1) primary key, mid int, Annex nvarchar(200))
GO
if object_id('BInMaterial') is null
create table BInMaterial (id int identity(1,1) primary key, MID int, proname nvarchar(100), mname nvarchar(100),
  MSub money, MCount numeric(18,2))
GO
if object_id('BridgeAndLost') is null
create table BridgeAndLost (id int identity(1,1) primary key, mid int, kind int, proname nvarchar(100),
  start int, posend int)
GO
if object_id('mddetail') is null
create table mddetail (id int identity(1,1) primary key, mdid int, mid int, mpid int, dept nvarchar(50),
  EName nvarchar(50), proname nvarchar(100), eprocedure nvarchar(50))
GO
if object_id('mprocedure') is null
create table mprocedure (id int identity(1,1) primary key, mid int, isfinished bit default 0,
  dname nvarchar(50), Dprocedure nvarchar(50), Accepter nvarchar(50))
GO
if object_id('countryp') is null
create table countryp (id int identity(1,1) primary key, pname nvarchar(100), cname nvarchar(50), fname nvarchar(100))
GO
if object_id('mfinance') is null
create table mfinance (id int identity(1,1) primary key, mid int, fdate datetime)
GO
if object_id('dproduct') is null
create table dproduct (id int identity(1,1) primary key, pname nvarchar(100), did int)
GO
if object_id('dept') is null
create table dept (id int identity(1,1) primary key, name nvarchar(50))
GO
if object_id('depttoothproduce') is null
create table depttoothproduce (id int identity(1,1) primary key, dept nvarchar(50), deptprocedure nvarchar(50),
  product nvarchar(100))
GO
if object_id('employproduce') is null
create table employproduce (id int identity(1,1) primary key, produce nvarchar(50), eid int)
GO
if object_id('employ') is null
create table employ (id int identity(1,1) primary key, name nvarchar(50), othername nvarchar(50))
GO
if object_id('HospitalPriceRange') is null
create table HospitalPriceRange (id int identity(1,1) primary key, hid int, PName nvarchar(100))
GO
if object_id('HospitalRPriceRange') is null
create table HospitalRPriceRange (id int identity(1,1) primary key, hid int, PName nvarchar(100))
GO
if object_id('pvalue') is null
create table pvalue (id int identity(1,1) primary key, HID int, PName nvarchar(100), Price money, RPrice money)
GO
if object_id('ProductNotCard') is null
create table ProductNotCard (id int identity(1,1) primary key, PID int, HID int)
GO
if object_id('InternalRedo') is null
create table InternalRedo (id int identity(1,1) primary key, orderid int, ReDoTime datetime, RedoKind nvarchar(50))
GO
if object_id('InternalRedoReason') is null
create table InternalRedoReason (id int identity(1,1) primary key, InternalRedoID int, ReasonID int,
  ReasonPerson nvarchar(50), DeptName nvarchar(50))
GO
if object_id('InterOuterReason') is null
create table InterOuterReason (ID int identity(1,1) primary key, Reason nvarchar(200))
GO
if object_id('InternalRedoDetail') is null
create table InternalRedoDetail (id int identity(1,1) primary key, internalredoid int, EmployeeName nvarchar(50),
  ProcessName nvarchar(50), TeethName nvarchar(100), TeethNum int)
GO
if object_id('InternalRedoProduct') is null
create table InternalRedoProduct (id int identity(1,1) primary key, internalredoid int, teethname nvarchar(100),
  TeethPosition nvarchar(200))
GO
if object_id('redopos') is null
create table redopos (id int identity(1,1) primary key, mid int, pos nvarchar(10))
GO
if object_id('reasonperson') is null
create table reasonperson (id int identity(1,1) primary key, rdmid int, Ename nvarchar(50), Dept nvarchar(50))
GO
if object_id('redodetail') is null
create table redodetail (id int identity(1,1) primary key, mid int, remark nvarchar(500), isdreason int,
  isereason int, isok int, NextDept nvarchar(50))
GO
if object_id('MReason') is null
create table MReason (id int identity(1,1) primary key, MID int, OReasonID int)
GO
if object_id('CertificateMaterial') is null
create table CertificateMaterial (id int identity(1,1) primary key, mid int, Material nvarchar(100))
GO

-- The order's tooth positions for one product, comma-separated ('' when none).
if object_id('getTPos') is not null
drop function getTPos
GO
create function dbo.getTPos (@mid int, @toothkind nvarchar(100))
returns nvarchar(1000)
as
begin
  declare @pos nvarchar(1000)
  set @pos = ''
  select @pos = @pos + ',' + TPosition from mdetail where MID = @mid and ToothKind = @toothkind order by TPosition
  if len(@pos) > 0 set @pos = substring(@pos, 2, len(@pos))
  return @pos
end
GO

-- Print templates: made anew
if object_id('v_dy') is not null drop view v_dy
GO
if object_id('v_mbxm') is not null drop view v_mbxm
GO
if object_id('v_mbzz') is not null drop view v_mbzz
GO
if object_id('tb_xmys') is not null drop table tb_xmys
GO
if object_id('tb_mb') is not null drop table tb_mb
GO
if object_id('tb_paper') is not null drop table tb_paper
GO
if object_id('tb_xm') is not null drop table tb_xm
GO
create table tb_mb (mbid int identity(1,1) primary key, mbname nvarchar(50), zzid int, printcross int default 0,
  rowpicth float default 1, timelx nvarchar(50) default 'YYYY-MM-DD', pricelx nvarchar(20) default '实价',
  mblx int default 1, howmanytoothkind int default 0, LastYearKind nvarchar(2) default '11',
  ProductSet nvarchar(10) default '0', PrintDirection int default 0, sendtimeStyle int default 0)
GO
create table tb_paper (zzid int identity(1,1) primary key, zzbh nvarchar(20), zzname nvarchar(50),
  zsizew int, zsizeh int)
GO
create table tb_xm (xmid int, xmname nvarchar(50), xmdata nvarchar(100), lxid int, xmnum int)
GO
create table tb_xmys (id int identity(1,1) primary key, xmid int, ztid nvarchar(50), size int default 9,
  underline bit default 0, x int, y int, bold bit default 0, mbid int, xmsizeh float default 0,
  xmsizew float default 0, othername nvarchar(200), isnewline int default 0, timeLX nvarchar(50))
GO
create view v_mbzz as
select tb_mb.mbid, tb_paper.zzname from tb_mb join tb_paper on tb_mb.zzid = tb_paper.zzid
GO
create view v_mbxm as
select ys.mbid, ys.xmid, ys.ztid, ys.size, ys.underline, ys.x, ys.y, ys.bold, xm.xmname, ys.xmsizeh,
  ys.xmsizew, ys.othername, ys.isnewline, ys.timeLX
from tb_xmys ys join tb_xm xm on ys.xmid = xm.xmid
GO
create view v_dy as
select ys.mbid, xm.xmname, xm.xmdata, ys.ztid, ys.size, ys.underline, ys.x, ys.y, ys.bold, ys.xmsizeh,
  ys.xmsizew, p.zsizeh, p.zsizew, ys.othername
from tb_xmys ys join tb_xm xm on ys.xmid = xm.xmid join tb_mb mb on ys.mbid = mb.mbid
  join tb_paper p on mb.zzid = p.zzid
GO
insert into tb_paper (zzname, zsizew, zsizeh) values ('订单卡>100*150', 150, 100)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (0, 'line', '', 0, 0)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (1, 'pic', '', 0, 0)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (-1, '自定义', 'custom.othername', 0, 0)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (-2, '条形码keywords', 'barcode', 0, 0)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (66, '二维码keywords', 'qrcode', 0, 0)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (67, '师傅位置', '', 0, 0)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (2, '订单编号', 'orderid.FactureNo', 1, 1)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (3, '医院名称', 'Mechanic.HName', 1, 2)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (4, '医生姓名', 'Mechanic.DName', 1, 3)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (5, '患者姓名', 'Mechanic.PName', 1, 4)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (6, '收模日期', 'Mechanic.AcceptDate', 1, 5)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (7, '发货日期', 'Mechanic.sendtime', 1, 6)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (8, '备注', 'Mechanic.remark', 1, 7)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (9, '地区', 'Mechanic.area', 1, 8)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (10, '业务员', 'Mechanic.sendman', 1, 9)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (11, '盒号', 'Mechanic.boxno', 1, 10)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (12, '客户单号', 'Mechanic.customnum', 1, 11)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (13, '打印时间', 'printtime.now', 1, 12)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (14, '制单人', 'operator.name', 1, 13)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (15, '合计', 'heji.sub', 1, 14)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (16, '大写金额', 'dxprice.sub', 1, 15)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (17, '计划交货时间', 'Mechanic.DeliverDate', 1, 16)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (18, '制作完成时间', 'Mechanic.FinishDate', 1, 17)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (19, '随单附件', 'MAnnex.Annex', 1, 18)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (20, '患者年龄', 'Mechanic.PAge', 1, 19)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (21, '医生备注', 'Doctor.Remark', 1, 20)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (22, '订单类型', 'Mechanic.prokind', 1, 21)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (23, '试戴类型', 'Mechanic.mquality', 1, 22)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (24, '医院地址', 'Hospital.Address', 1, 23)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (25, '医院电话', 'Hospital.Tel', 1, 24)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (26, '医院备注', 'Hospital.Remark', 1, 25)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (27, '设计要求', 'Mechanic.Instruction', 1, 26)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (28, '医院编码', 'Hospital.NameCode', 1, 27)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (29, '模型数量', 'Mechanic.ModelNum', 1, 28)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (30, '付款类型', 'Hospital.CusKind', 1, 29)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (31, '公司编码', 'SystemSet.CompanyNo.Value1', 1, 30)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (32, '订单批号', 'Mechanic.Material', 1, 31)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (33, '产品名称', 'MDetail.ToothKind', 1, 32)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (34, '颜色', 'MDetail.color', 1, 33)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (35, '数量', 'MDetail.TPosition', 1, 34)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (36, '单价', 'MDetail.price', 1, 35)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (37, '小计', 'MDetail.price', 1, 36)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (38, '牙位', 'MDetail.TPosition', 1, 37)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (39, '牙位合计', 'toothsub.TPosition', 1, 38)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (40, '公司名称', 'SystemSet.CapName.Value1', 2, 1)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (41, '公司电话', 'SystemSet.CapTel.Value1', 2, 2)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (42, '公司地址', 'SystemSet.CapAddress.Value1', 2, 3)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (43, 'logo', 'SystemSet.capname.value3', 2, 4)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (44, '内返类别', 'InternalRedo.RedoKind', 3, 1)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (45, '内返责任人', 'InternalRedoReason.ReasonPerson', 3, 2)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (46, '内返责任工序', 'InternalRedoReason.DeptName', 3, 3)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (47, '内返原因', 'InternalRedoReason.Reason', 3, 4)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (48, '内返接收工序', 'InternalRedoDetail.ProcessName', 3, 5)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (49, '内返接收人', 'InternalRedoDetail.EmployeeName', 3, 6)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (50, '内返时间', 'InternalRedo.ReDoTime', 3, 7)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (51, '内返产品', 'InternalRedoProduct.teethname', 3, 8)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (52, '内返牙位', 'InternalRedoProduct.TeethPosition', 3, 9)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (53, '内返数量', 'InternalRedoDetail.TeethNum', 3, 10)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (70, '去向工序', 'ReDoDetail.NextDept', 4, 1)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (71, '外返类别', 'Mechanic.ReDoKind', 4, 2)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (72, '外返责任人', 'ReasonPerson.Ename', 4, 3)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (73, '外返责任部门', 'ReasonPerson.Dept', 4, 4)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (74, '外返备注', 'ReDoDetail.Remark', 4, 5)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (75, '外返原因', 'MReason.Reason', 4, 6)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (76, '原单号', 'Mechanic.oldnum', 4, 7)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (77, '上次制作人', 'MDDetail.EName', 4, 8)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (78, '外返产品', 'MDetail.ToothKind', 4, 9)
insert into tb_xm (xmid, xmname, xmdata, lxid, xmnum) values (79, '外返牙位', 'ReDoPos.pos', 4, 10)
GO
