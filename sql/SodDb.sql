CREATE TABLE LevelList (Name nvarchar(32), Level int, ClassName nvarchar(32), Flag int);
