-- The InPort database (Storage Card\DB_Inport2.sdf): the tables and columns its SQL uses.
-- BoreholeNo is SQL Server Compact's nchar(6), which compares ignoring trailing blanks.
create table Site (SiteCode nvarchar(20) primary key, SiteName nvarchar(35), Operator nvarchar(30), Boreholes smallint);
create table Borehole (SiteCode nvarchar(20), BoreholeNo nchar(6) collate rtrim, StartDepth numeric(7,2), EndDepth numeric(7,2), Interval numeric(4,2),
  A0Dir nvarchar(10), Units nchar(1), Operator nvarchar(30), Type nchar(1), ReadOK nchar(1), CurrentDir smallint);
create table Reading (SiteCode nvarchar(20), ProbeNo smallint, BoreholeNo nchar(6) collate rtrim, ReadingNo smallint, A0Reading smallint, A180Reading smallint,
  B0Reading smallint, B180Reading smallint, Temperature smallint, ReadingDate datetime, Operator nvarchar(30), Downloaded nchar(1), RealDate datetime);
create table ReadingBackup (SiteCode nvarchar(20), ProbeNo smallint, BoreholeNo nchar(6) collate rtrim, ReadingNo smallint, A0Reading smallint, A180Reading smallint,
  B0Reading smallint, B180Reading smallint, Temperature smallint, ReadingDate datetime, Operator nvarchar(30), RealDate datetime);
create table Calibration (ProbeNo smallint, Operator nvarchar(30), Samples smallint, Units nchar(1), CalDate datetime,
  AplusP0 float, AplusP1 float, AplusP2 float, AplusP3 float, AplusP4 float, AplusC0 float, AplusC1 float, AplusC2 float, AplusC3 float, AplusC4 float,
  AminusP0 float, AminusP1 float, AminusP2 float, AminusP3 float, AminusP4 float, AminusC0 float, AminusC1 float, AminusC2 float, AminusC3 float, AminusC4 float,
  A0Offset float, A0 float, B0 float, Aplus30 float, Bplus30 float, Aminus30 float, Bminus30 float);
create table Admin (AllowRenewCals nchar(1));
insert into Admin (AllowRenewCals) values ('N');
