CREATE TABLE UL (ChName nvarchar(32), ChLv int, ChType int, ClanName nvarchar(32));
CREATE TABLE CL (IDX int, ClanName nvarchar(32), Cpoint int, SiegeMoney bigint);
