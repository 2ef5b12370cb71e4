-- Demo card template for PrintExample, for a database made by 001_lanteNia/src/Drarolio.sql (which
-- clears the print templates: run this after it) with orders (examples/OrdersExample/demo-data.sql).
-- The template 打印示例 is laid out on a 300 x 200 mm page with room for text and codes drawn about
-- 3.8 times too large by libgdiplus. Order 1 gets a lost tooth (35) where it has none, and the QR
-- code a link prefix where there is none.
if not exists (select * from tb_mb where mbname = '打印示例')
begin
insert into tb_paper (zzname, zsizew, zsizeh) values ('打印示例>200*300', 300, 200)
insert into tb_mb (mbname, zzid, rowpicth, ProductSet) select '打印示例', max(zzid), 3, '1' from tb_paper
declare @mb int
select @mb = max(mbid) from tb_mb
-- x is the top and y the left (mm); a barcode's width (px) is in xmsizeh and its height in xmsizew,
-- a QR code's version in xmsizeh and its pixels a module in xmsizew, a box's height in xmsizeh.
insert into tb_xmys (xmid, ztid, size, x, y, mbid, xmsizeh, xmsizew, othername) values
 (-1, '宋体', 12, 5, 5, @mb, 0, 0, '义齿加工单'), (-2, 'Code 128', 9, 5, 110, @mb, 130, 30, ''),
 (66, '宋体', 9, 5, 250, @mb, 5, 1, ''), (0, '宋体', 9, 52, 5, @mb, 1, 290, ''),
 (2, '宋体', 9, 58, 5, @mb, 0, 0, ''), (3, '宋体', 9, 58, 150, @mb, 0, 0, ''),
 (4, '宋体', 9, 76, 5, @mb, 0, 0, ''), (5, '宋体', 9, 76, 150, @mb, 0, 0, ''),
 (1, '宋体', 9, 97, 3, @mb, 58, 294, ''),
 (-1, '宋体', 9, 100, 5, @mb, 0, 0, '产品'), (-1, '宋体', 9, 100, 70, @mb, 0, 0, '颜色'),
 (-1, '宋体', 9, 100, 120, @mb, 0, 0, '数量'), (-1, '宋体', 9, 100, 170, @mb, 0, 0, '单价'),
 (-1, '宋体', 9, 100, 230, @mb, 0, 0, '小计'),
 (33, '宋体', 9, 118, 5, @mb, 0, 0, ''), (34, '宋体', 9, 118, 70, @mb, 0, 0, ''),
 (35, '宋体', 9, 118, 120, @mb, 0, 0, ''), (36, '宋体', 9, 118, 170, @mb, 0, 0, ''),
 (37, '宋体', 9, 118, 230, @mb, 0, 0, ''),
 (-1, '宋体', 9, 160, 170, @mb, 0, 0, '合计'), (15, '宋体', 9, 160, 230, @mb, 0, 0, ''),
 (16, '宋体', 9, 178, 5, @mb, 0, 0, '')
end
GO
if exists (select * from mechanic where id = 1) and not exists (select * from BridgeAndLost where mid = 1)
insert into BridgeAndLost (mid, kind, proname, start) values (1, 1, '全冠', 35)
GO
if not exists (select * from systemset where Kind = 'CapQRCode')
insert into systemset (Kind, Value1) values ('CapQRCode', 'http://lab.example/order?')
GO
