-- Demo orders for OrdersExample, for a database made by 001_lanteNia/src/Drarolio.sql; adds
-- nothing where there are orders already. Orders 1 and 2 are in 北区 at 仁爱医院, order 3 in 南区;
-- order 1 has an open step in 瓷粉部, where 小王 did 上瓷 on its 烤瓷牙 and 修形 is still to do.
if not exists (select * from mechanic)
begin
insert into hospital (Name, CusKind) values ('仁爱医院', '诊所'), ('康复医院', '医院')
insert into mechanic (FactureNo, customnum, area, HName, DName, PName, sendman, boxno, prokind,
  AcceptDate, DeliverDate, finished, TryState, IsFree, sub, priced) values
 ('A001', 'C1', '北区', '仁爱医院', '王医生', '张三', '李四', '12', '正常', '2024-03-01', '2024-03-05', 0, 1, 0, 320, 300),
 ('A002', 'C2', '北区', '仁爱医院', '赵医生', '李五', '李四', '9', '返工', '2024-03-02', '2024-03-06', 5, 0, 1, 150, 140),
 ('A003', 'C3', '南区', '康复医院', '钱医生', '王六', '孙七', '', '正常', '2024-03-03', '2024-03-07', 0, 0, 0, 90, 90)
insert into mdetail (MID, ToothKind, TPosition, color, price) values
 (1, '烤瓷牙', '11', 'A2', 100), (1, '烤瓷牙', '12', 'A2', 100), (1, '全冠', '36', 'A3', 120),
 (2, '全冠', '46', 'B1', 150), (3, '烤瓷牙', '21', 'A1', 90)
insert into mprocedure (mid, isfinished, dname, Dprocedure, Accepter) values (1, 0, '瓷粉部', '瓷粉部', '老张')
insert into mddetail (mdid, mid, mpid, dept, EName, proname, eprocedure) values (1, 1, 1, '瓷粉部', '小王', '烤瓷牙', '上瓷')
insert into dept (name) values ('瓷粉部')
insert into dproduct (pname, did) values ('烤瓷牙', 1)
insert into depttoothproduce (dept, deptprocedure, product) values ('瓷粉部', '上瓷', '烤瓷牙'), ('瓷粉部', '修形', '烤瓷牙')
insert into employ (name, othername) values ('007', '小王')
insert into employproduce (produce, eid) values ('上瓷', 1)
end
GO
