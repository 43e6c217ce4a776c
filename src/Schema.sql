-- Tables and views that namespace1.SqlConnect and namespace1.SqlConnectDatabase read and write,
-- with the columns their SQL names. DonarReg, DonarComp and DonarComp1 are the saved queries
-- the registers read from.

CREATE TABLE company (cocode int, cname nvarchar(100), UserId nvarchar(50), Pass1 nvarchar(50), SenderId nvarchar(50), CoName nvarchar(100));
CREATE TABLE Hdd_No (hddNo nvarchar(50));
CREATE TABLE acmaster (cmncode int, cmnname nvarchar(100), csbcode nvarchar(20), deleted bit);
CREATE TABLE bcode (bcode int, bname nvarchar(100), bcode1 int, bcode2 int);
CREATE TABLE customer (cCustid int, cname nvarchar(100), gname nvarchar(100), cCatcode nvarchar(10));
CREATE TABLE shmaster (Custid int, cname nvarchar(100), gname nvarchar(100), cCatcode nvarchar(10));
CREATE TABLE transmaster (macno int, acno int, parti nvarchar(100), tdate datetime, camt int, tcamt int, damt int, tdamt int, tot1 int, tot2 int, status nvarchar(10), vno int, cCatcode nvarchar(10), custid int, acnum int, username nvarchar(50), ttime nvarchar(20));
CREATE TABLE exetrans (cCatcode nvarchar(10), catname nvarchar(100), custid int, acnum int, macno int, camt int, tcamt int, damt int, tdamt int, tot1 int, tot2 int, balance int, tdate datetime, mode nvarchar(20), vno int, status nvarchar(10), parti nvarchar(100), type nvarchar(20), chqno nvarchar(20));
CREATE TABLE InvMaster (invno int);
CREATE TABLE rawmaster (matcode nvarchar(20), matcode1 int);
CREATE TABLE dept (deptno int);

CREATE TABLE Statecode (stcode int, stname nvarchar(100));
CREATE TABLE distcode (dcode int, dname nvarchar(100), Region nvarchar(100), dchk bit);
CREATE TABLE talukacode (dcode int, tcode int, tname nvarchar(100), tchk bit);
CREATE TABLE dispcode (dcode int, tcode int, dispcode int, dispname nvarchar(100), dchk bit);

CREATE TABLE htmaster (height float, bsam float, bmam float, bnor float, gsam float, gmam float, gnor float);
CREATE TABLE htmaster1 (height float, bsam float, bmam float, bnor float, gsam float, gmam float, gnor float);
CREATE TABLE agemaster (age int, b3sd float, b2sd float, bmwt float, g3sd float, g2sd float, gmwt float);
CREATE TABLE muac (months int, [bmam-2sd] float, [bnor-1sd] float, bmedian float, b1sd float, b2sd float, b3sd float,
  [gmam-2sd] float, [gnor-1sd] float, gmedian float, g1sd float, g2sd float, g3sd float);

CREATE TABLE DonarInf (donarid int, ycode int, rdate datetime, dname nvarchar(100), taddress nvarchar(200), age int, gender nvarchar(10), mobno nvarchar(20));
CREATE TABLE Bdonation (donarid int, bagno int, tdate datetime, segno nvarchar(20), bqty int, bagtype nvarchar(20), bgroup nvarchar(10), ttime nvarchar(20));
CREATE TABLE PatientInf (Pid int, ycode int, rdate datetime);
CREATE TABLE Brequest (reqno int);
CREATE TABLE BlRcomp (Id int PRIMARY KEY, bagno int, batchno nvarchar(20), comptype nvarchar(10), btype nvarchar(20), bgroup nvarchar(10),
  tdate datetime, ctdate datetime, edate datetime, ddate datetime, stock int, bstock int, rqty int, units int, mode nvarchar(20),
  septed bit, sept bit, disted bit, billno int, stime nvarchar(20), etime nvarchar(20), ttime nvarchar(20), tname nvarchar(50), moff nvarchar(50));
CREATE TABLE BlRate (ctype nvarchar(10), btype nvarchar(20), rate float);
CREATE TABLE BlIssue (billno int, idate datetime);
CREATE TABLE BlSample (sid int, tdate datetime);
CREATE TABLE BlTest (bagno int, vdrl nvarchar(10), hbsag nvarchar(10), hcv nvarchar(10), hiv nvarchar(10), mpv nvarchar(10), anti nvarchar(10), remark nvarchar(100), moff nvarchar(50), tested bit);
CREATE TABLE UntestedReg (bagno int, btype nvarchar(20), bgroup nvarchar(10), comptype nvarchar(10));
CREATE TABLE PatIssueQue (bagno int, comptype nvarchar(10), pname nvarchar(100), page int, pbgroup nvarchar(10));
CREATE TABLE OthIssueQue (bagno int, comptype nvarchar(10), a1 nvarchar(100));

CREATE TABLE wbbal (btype nvarchar(20), bgroup nvarchar(10), wb int, bstock int, tdate datetime, cdate datetime, edate datetime);
CREATE TABLE pcvbal (btype nvarchar(20), bgroup nvarchar(10), pcv int, bstock int, tdate datetime, cdate datetime, edate datetime);
CREATE TABLE ffpbal (btype nvarchar(20), bgroup nvarchar(10), ffp int, bstock int, tdate datetime, cdate datetime, edate datetime);
CREATE TABLE rdpbal (btype nvarchar(20), bgroup nvarchar(10), rdp int, bstock int, tdate datetime, cdate datetime, edate datetime);
CREATE TABLE sdpbal (btype nvarchar(20), bgroup nvarchar(10), sdp int, bstock int, tdate datetime, cdate datetime, edate datetime);
CREATE TABLE cryobal (btype nvarchar(20), bgroup nvarchar(10), cryo int, bstock int, tdate datetime, cdate datetime, edate datetime);

CREATE TABLE cprereg (tdate datetime, bagno int, batchno nvarchar(20), bgroup nvarchar(10), ttime nvarchar(20), qty int, tname nvarchar(50), mo nvarchar(50), etime nvarchar(20), sept bit,
  wwb int, wedt datetime, widt datetime, wpcv int, pedt datetime, pidt datetime, wffp int, fedt datetime, fidt datetime,
  wrdp int, redt datetime, ridt datetime, wsdp int, sedt datetime, sidt datetime, wcry int, cedt datetime);
CREATE TABLE MasterReg (bagno int, tdate datetime, ttime nvarchar(20), stockno nvarchar(20), dname nvarchar(100), dadd nvarchar(200), age int, gender nvarchar(10),
  qty int, btype nvarchar(20), dmobno nvarchar(20), bgroup nvarchar(10), ctdate datetime, bno int,
  vdrl nvarchar(10), hbsag nvarchar(10), hcv nvarchar(10), hiv nvarchar(10), mp nvarchar(10), anti nvarchar(10), remark nvarchar(100), moff nvarchar(50),
  wb int, wbedate datetime, wbidate datetime, wbname nvarchar(100), wbage int, wbgender nvarchar(10),
  pcv int, pcvedate datetime, pcvidate datetime, pcvname nvarchar(100), pcvage int, pcvgender nvarchar(10),
  ffp int, ffpedate datetime, ffpidate datetime, ffpname nvarchar(100), ffpage int, ffpgender nvarchar(10),
  rdp int, rdpedate datetime, rdpidate datetime, rdpname nvarchar(100), rdpage int, rdpgender nvarchar(10),
  sdp int, sdpedate datetime, sdpidate datetime, sdpname nvarchar(100), sdpage int, sdpgender nvarchar(10));

CREATE VIEW DonarReg AS SELECT * FROM Bdonation INNER JOIN DonarInf ON Bdonation.donarid = DonarInf.donarid;
CREATE VIEW DonarComp AS SELECT * FROM BlRcomp INNER JOIN DonarReg ON BlRcomp.bagno = DonarReg.bagno;
CREATE VIEW DonarComp1 AS SELECT * FROM BlRcomp INNER JOIN Bdonation ON BlRcomp.bagno = Bdonation.bagno;
